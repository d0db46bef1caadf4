' Lays out the location dialog so that it scales with the window: a fixed design of 272 by 525
' units is stretched by one scale factor, and every control is placed, sized, given a font and set
' to right-to-left or not. MyRedraw does all the work and runs whenever the form is resized or
' shown or hidden. It returns early while the form is hidden or too small. For each control it
' hands the control's design rectangle, the scale and its container's width to setsize, then
' copies the resulting TempPoint and TempSize into that control. Containers are laid out before
' the controls inside them, because each child's call reads the container's width after it has
' been set.
Partial Friend Class frmLocation
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Recomputes the whole layout from scratch on each call. Positions come only from the design
    ''' numbers and the current client size, so the result does not depend on the layout before it.
    ''' </summary>
    Private Sub MyRedraw()

        ' The scale from design units to pixels. The same value multiplies the 8 pt base font, so
        ' text grows with the controls.
        Dim FontSize As Double
        ' One Font built per call and assigned to every control below, so all text shares a single
        ' size.
        Dim MyFont As Font
        ' Filled by each setsize call and copied out at once, before the next call reuses them.
        Dim TempPoint As Point, TempSize As Size

        ' While hidden, a resize does nothing. The VisibleChanged handler calls back in when the
        ' form appears, so the skipped layout is applied then.
        If Visible = False Then Exit Sub
        '''''''''''''''''calculate a font size based on form size
        If ClientSize.Width < 272 / 525 * ClientSize.Height Then
            ' When the client area is narrower than the design's 272 / 525 of its height, the scale
            ' comes from the width; otherwise it comes from the height, so the whole design fits.
            ' For example, 500 by 1050 gives 500 / 272 = 1.84, so the font is 14.7 pt, and 600 by
            ' 525 gives 525 / 525 = 1, so the font is 8 pt.
            FontSize = ClientSize.Width / 272
        Else : FontSize = ClientSize.Height / 525
        End If
        ' A client area of zero, for example while minimised, gives a scale of 0, and a Font of 0
        ' pt would be refused. Anything under 0.1 is skipped, and the controls keep their last
        ' layout. For example, a client 20 pixels wide and 200 high takes the width branch, 20 /
        ' 272 = 0.074, and stops here. The smallest font that gets through is 0.8 pt.
        If FontSize < 0.1 Then Exit Sub
        ' At scale 1, from a 272 by 525 client, this is Arial 8 pt. At scale 0.5, from a client
        ' 136 wide, it is 4 pt.
        MyFont = New Font("Arial", 8 * FontSize)
        ' Controls placed directly on the form pass the form's ClientSize.Width as the container
        ' width. Children of a frame pass that frame's width instead, so each setsize call works
        ' against the space of the control's own parent.
        setsize(8, 8, 256, 41, FontSize, ClientSize.Width, TempPoint, TempSize)
        Entrymode.Location = TempPoint
        Entrymode.Size = TempSize
        Entrymode.Font = MyFont
        ' blnRtl is read again for every control, so each control follows its current value, and
        ' no control inherits the setting from the form.
        If blnRtl = True Then
            Entrymode.RightToLeft = RightToLeft.Yes
        Else : Entrymode.RightToLeft = RightToLeft.No
        End If
        ' optName and optlatlong sit inside Entrymode, so their coordinates are relative to it,
        ' and the width passed is Entrymode's client width. That width was set just above, which
        ' is why Entrymode must be sized first.
        setsize(8, 16, 73, 17, FontSize, Entrymode.ClientSize.Width, TempPoint, TempSize)
        optName.Location = TempPoint
        optName.Size = TempSize
        optName.Font = MyFont
        If blnRtl = True Then
            optName.RightToLeft = RightToLeft.Yes
        Else : optName.RightToLeft = RightToLeft.No
        End If
        setsize(89, 16, 129, 17, FontSize, Entrymode.ClientSize.Width, TempPoint, TempSize)
        optlatlong.Location = TempPoint
        optlatlong.Size = TempSize
        optlatlong.Font = MyFont
        If blnRtl = True Then
            optlatlong.RightToLeft = RightToLeft.Yes
        Else : optlatlong.RightToLeft = RightToLeft.No
        End If
        ' The country, city and neighbourhood rows are 30 design units apart. Each label starts at
        ' x 8 and its combo box at x 89, and each combo box is 2 units higher and 5 units taller
        ' than its label, so the text lines up.
        setsize(8, 59, 73, 17, FontSize, ClientSize.Width, TempPoint, TempSize)
        lblCountry.Location = TempPoint
        lblCountry.Size = TempSize
        lblCountry.Font = MyFont
        If blnRtl = True Then
            lblCountry.RightToLeft = RightToLeft.Yes
        Else : lblCountry.RightToLeft = RightToLeft.No
        End If
        setsize(89, 57, 145, 22, FontSize, ClientSize.Width, TempPoint, TempSize)
        cboCountry.Location = TempPoint
        cboCountry.Size = TempSize
        cboCountry.Font = MyFont
        If blnRtl = True Then
            cboCountry.RightToLeft = RightToLeft.Yes
        Else : cboCountry.RightToLeft = RightToLeft.No
        End If
        setsize(8, 89, 73, 17, FontSize, ClientSize.Width, TempPoint, TempSize)
        lblCity.Location = TempPoint
        lblCity.Size = TempSize
        lblCity.Font = MyFont
        If blnRtl = True Then
            lblCity.RightToLeft = RightToLeft.Yes
        Else : lblCity.RightToLeft = RightToLeft.No
        End If
        setsize(89, 87, 145, 22, FontSize, ClientSize.Width, TempPoint, TempSize)
        cboCity.Location = TempPoint
        cboCity.Size = TempSize
        cboCity.Font = MyFont
        If blnRtl = True Then
            cboCity.RightToLeft = RightToLeft.Yes
        Else : cboCity.RightToLeft = RightToLeft.No
        End If
        setsize(8, 119, 73, 17, FontSize, ClientSize.Width, TempPoint, TempSize)
        lblNeighborhood.Location = TempPoint
        lblNeighborhood.Size = TempSize
        lblNeighborhood.Font = MyFont
        If blnRtl = True Then
            lblNeighborhood.RightToLeft = RightToLeft.Yes
        Else : lblNeighborhood.RightToLeft = RightToLeft.No
        End If
        setsize(89, 117, 145, 22, FontSize, ClientSize.Width, TempPoint, TempSize)
        cboNeighborhood.Location = TempPoint
        cboNeighborhood.Size = TempSize
        cboNeighborhood.Font = MyFont
        If blnRtl = True Then
            cboNeighborhood.RightToLeft = RightToLeft.Yes
        Else : cboNeighborhood.RightToLeft = RightToLeft.No
        End If
        ' Decimalmode starts at y 148, just below the neighbourhood row that ends at 139. It
        ' repeats the two-choice layout of Entrymode with the same inner coordinates.
        setsize(8, 148, 256, 41, FontSize, ClientSize.Width, TempPoint, TempSize)
        Decimalmode.Location = TempPoint
        Decimalmode.Size = TempSize
        Decimalmode.Font = MyFont
        If blnRtl = True Then
            Decimalmode.RightToLeft = RightToLeft.Yes
        Else : Decimalmode.RightToLeft = RightToLeft.No
        End If
        ' These two options are children of Decimalmode and take its client width, set in the
        ' lines above.
        setsize(8, 16, 73, 17, FontSize, Decimalmode.ClientSize.Width, TempPoint, TempSize)
        optDMS.Location = TempPoint
        optDMS.Size = TempSize
        optDMS.Font = MyFont
        If blnRtl = True Then
            optDMS.RightToLeft = RightToLeft.Yes
        Else : optDMS.RightToLeft = RightToLeft.No
        End If
        setsize(89, 16, 129, 17, FontSize, Decimalmode.ClientSize.Width, TempPoint, TempSize)
        optDeg.Location = TempPoint
        optDeg.Size = TempSize
        optDeg.Font = MyFont
        If blnRtl = True Then
            optDeg.RightToLeft = RightToLeft.Yes
        Else : optDeg.RightToLeft = RightToLeft.No
        End If
        ' The latitude frame spans y 197 to 243, and the longitude frame 251 to 297. Both use
        ' identical inner coordinates, so the two rows line up column for column.
        setsize(8, 197, 256, 46, FontSize, ClientSize.Width, TempPoint, TempSize)
        fraLatitude.Location = TempPoint
        fraLatitude.Size = TempSize
        fraLatitude.Font = MyFont
        If blnRtl = True Then
            fraLatitude.RightToLeft = RightToLeft.Yes
        Else : fraLatitude.RightToLeft = RightToLeft.No
        End If
        ' txtLat holds the single-field form and spans x 8 to 109. The degree, minute and second
        ' boxes below fill the same span: 8–33, 42–67 and 76–109. The two forms therefore share
        ' one area of the frame, and nothing here chooses which is visible.
        setsize(8, 16, 101, 20, FontSize, fraLatitude.Width, TempPoint, TempSize)
        txtLat.Location = TempPoint
        txtLat.Size = TempSize
        txtLat.Font = MyFont
        If blnRtl = True Then
            txtLat.RightToLeft = RightToLeft.Yes
        Else : txtLat.RightToLeft = RightToLeft.No
        End If
        ' This label and lblLatSec below get the same rectangle at x 109. One trails the single
        ' field, the other trails the seconds box, and both sit just before the hemisphere options
        ' at x 126.
        setsize(109, 17, 9, 17, FontSize, fraLatitude.Width, TempPoint, TempSize)
        lblLat2.Location = TempPoint
        lblLat2.Size = TempSize
        lblLat2.Font = MyFont
        If blnRtl = True Then
            lblLat2.RightToLeft = RightToLeft.Yes
        Else : lblLat2.RightToLeft = RightToLeft.No
        End If
        ' fraLatitude.Width is the frame's outer width, unlike the Entrymode and Decimalmode
        ' children, which use ClientSize.Width.
        setsize(8, 16, 25, 20, FontSize, fraLatitude.Width, TempPoint, TempSize)
        txtLatDeg.Location = TempPoint
        txtLatDeg.Size = TempSize
        txtLatDeg.Font = MyFont
        If blnRtl = True Then
            txtLatDeg.RightToLeft = RightToLeft.Yes
        Else : txtLatDeg.RightToLeft = RightToLeft.No
        End If
        setsize(33, 17, 9, 17, FontSize, fraLatitude.Width, TempPoint, TempSize)
        lblLatDeg.Location = TempPoint
        lblLatDeg.Size = TempSize
        lblLatDeg.Font = MyFont
        If blnRtl = True Then
            lblLatDeg.RightToLeft = RightToLeft.Yes
        Else : lblLatDeg.RightToLeft = RightToLeft.No
        End If
        setsize(42, 16, 25, 20, FontSize, fraLatitude.Width, TempPoint, TempSize)
        txtLatMin.Location = TempPoint
        txtLatMin.Size = TempSize
        txtLatMin.Font = MyFont
        If blnRtl = True Then
            txtLatMin.RightToLeft = RightToLeft.Yes
        Else : txtLatMin.RightToLeft = RightToLeft.No
        End If
        setsize(67, 17, 9, 17, FontSize, fraLatitude.Width, TempPoint, TempSize)
        lblLatMin.Location = TempPoint
        lblLatMin.Size = TempSize
        lblLatMin.Font = MyFont
        If blnRtl = True Then
            lblLatMin.RightToLeft = RightToLeft.Yes
        Else : lblLatMin.RightToLeft = RightToLeft.No
        End If
        setsize(76, 16, 33, 20, FontSize, fraLatitude.Width, TempPoint, TempSize)
        txtLatSec.Location = TempPoint
        txtLatSec.Size = TempSize
        txtLatSec.Font = MyFont
        If blnRtl = True Then
            txtLatSec.RightToLeft = RightToLeft.Yes
        Else : txtLatSec.RightToLeft = RightToLeft.No
        End If
        setsize(109, 17, 9, 17, FontSize, fraLatitude.Width, TempPoint, TempSize)
        lblLatSec.Location = TempPoint
        lblLatSec.Size = TempSize
        lblLatSec.Font = MyFont
        If blnRtl = True Then
            lblLatSec.RightToLeft = RightToLeft.Yes
        Else : lblLatSec.RightToLeft = RightToLeft.No
        End If
        ' The North and South options start after the coordinate fields, at x 126 and x 191. Each
        ' is 57 wide, so South ends at 248, inside the frame's 256 width.
        setsize(126, 17, 57, 17, FontSize, fraLatitude.Width, TempPoint, TempSize)
        optNorth.Location = TempPoint
        optNorth.Size = TempSize
        optNorth.Font = MyFont
        If blnRtl = True Then
            optNorth.RightToLeft = RightToLeft.Yes
        Else : optNorth.RightToLeft = RightToLeft.No
        End If
        setsize(191, 17, 57, 17, FontSize, fraLatitude.Width, TempPoint, TempSize)
        optSouth.Location = TempPoint
        optSouth.Size = TempSize
        optSouth.Font = MyFont
        If blnRtl = True Then
            optSouth.RightToLeft = RightToLeft.Yes
        Else : optSouth.RightToLeft = RightToLeft.No
        End If
        ' Longitude repeats the latitude layout 54 units lower, with East and West in place of
        ' North and South.
        setsize(8, 251, 256, 46, FontSize, ClientSize.Width, TempPoint, TempSize)
        fraLongitude.Location = TempPoint
        fraLongitude.Size = TempSize
        fraLongitude.Font = MyFont
        If blnRtl = True Then
            fraLongitude.RightToLeft = RightToLeft.Yes
        Else : fraLongitude.RightToLeft = RightToLeft.No
        End If
        ' As in the latitude frame, txtLong covers the same area as the three degree, minute and
        ' second boxes, and lblLongDeg2 shares its rectangle with lblLongSec.
        setsize(8, 16, 101, 20, FontSize, fraLongitude.Width, TempPoint, TempSize)
        txtLong.Location = TempPoint
        txtLong.Size = TempSize
        txtLong.Font = MyFont
        If blnRtl = True Then
            txtLong.RightToLeft = RightToLeft.Yes
        Else : txtLong.RightToLeft = RightToLeft.No
        End If
        setsize(109, 17, 9, 17, FontSize, fraLongitude.Width, TempPoint, TempSize)
        lblLongDeg2.Location = TempPoint
        lblLongDeg2.Size = TempSize
        lblLongDeg2.Font = MyFont
        If blnRtl = True Then
            lblLongDeg2.RightToLeft = RightToLeft.Yes
        Else : lblLongDeg2.RightToLeft = RightToLeft.No
        End If
        setsize(8, 16, 25, 20, FontSize, fraLongitude.Width, TempPoint, TempSize)
        txtLongDeg.Location = TempPoint
        txtLongDeg.Size = TempSize
        txtLongDeg.Font = MyFont
        If blnRtl = True Then
            txtLongDeg.RightToLeft = RightToLeft.Yes
        Else : txtLongDeg.RightToLeft = RightToLeft.No
        End If
        setsize(33, 17, 9, 17, FontSize, fraLongitude.Width, TempPoint, TempSize)
        lblLongDeg.Location = TempPoint
        lblLongDeg.Size = TempSize
        lblLongDeg.Font = MyFont
        If blnRtl = True Then
            lblLongDeg.RightToLeft = RightToLeft.Yes
        Else : lblLongDeg.RightToLeft = RightToLeft.No
        End If
        setsize(42, 16, 25, 20, FontSize, fraLongitude.Width, TempPoint, TempSize)
        txtLongMin.Location = TempPoint
        txtLongMin.Size = TempSize
        txtLongMin.Font = MyFont
        If blnRtl = True Then
            txtLongMin.RightToLeft = RightToLeft.Yes
        Else : txtLongMin.RightToLeft = RightToLeft.No
        End If
        setsize(67, 17, 9, 17, FontSize, fraLongitude.Width, TempPoint, TempSize)
        lblLongMin.Location = TempPoint
        lblLongMin.Size = TempSize
        lblLongMin.Font = MyFont
        If blnRtl = True Then
            lblLongMin.RightToLeft = RightToLeft.Yes
        Else : lblLongMin.RightToLeft = RightToLeft.No
        End If
        setsize(76, 16, 33, 20, FontSize, fraLongitude.Width, TempPoint, TempSize)
        txtLongSec.Location = TempPoint
        txtLongSec.Size = TempSize
        txtLongSec.Font = MyFont
        If blnRtl = True Then
            txtLongSec.RightToLeft = RightToLeft.Yes
        Else : txtLongSec.RightToLeft = RightToLeft.No
        End If
        setsize(109, 17, 9, 17, FontSize, fraLongitude.Width, TempPoint, TempSize)
        lblLongSec.Location = TempPoint
        lblLongSec.Size = TempSize
        lblLongSec.Font = MyFont
        If blnRtl = True Then
            lblLongSec.RightToLeft = RightToLeft.Yes
        Else : lblLongSec.RightToLeft = RightToLeft.No
        End If
        setsize(126, 17, 57, 17, FontSize, fraLongitude.Width, TempPoint, TempSize)
        optEast.Location = TempPoint
        optEast.Size = TempSize
        optEast.Font = MyFont
        If blnRtl = True Then
            optEast.RightToLeft = RightToLeft.Yes
        Else : optEast.RightToLeft = RightToLeft.No
        End If
        setsize(191, 17, 57, 17, FontSize, fraLongitude.Width, TempPoint, TempSize)
        optWest.Location = TempPoint
        optWest.Size = TempSize
        optWest.Font = MyFont
        If blnRtl = True Then
            optWest.RightToLeft = RightToLeft.Yes
        Else : optWest.RightToLeft = RightToLeft.No
        End If
        ' The height row has a label, a 33-wide text box at x 137 and a unit label at x 178. The
        ' boxes are one unit higher than the labels, as in the rows above.
        setsize(8, 306, 121, 17, FontSize, ClientSize.Width, TempPoint, TempSize)
        lblHeight.Location = TempPoint
        lblHeight.Size = TempSize
        lblHeight.Font = MyFont
        If blnRtl = True Then
            lblHeight.RightToLeft = RightToLeft.Yes
        Else : lblHeight.RightToLeft = RightToLeft.No
        End If
        setsize(137, 305, 33, 20, FontSize, ClientSize.Width, TempPoint, TempSize)
        txtHeight.Location = TempPoint
        txtHeight.Size = TempSize
        txtHeight.Font = MyFont
        If blnRtl = True Then
            txtHeight.RightToLeft = RightToLeft.Yes
        Else : txtHeight.RightToLeft = RightToLeft.No
        End If
        setsize(178, 306, 121, 17, FontSize, ClientSize.Width, TempPoint, TempSize)
        lblHeightM.Location = TempPoint
        lblHeightM.Size = TempSize
        lblHeightM.Font = MyFont
        If blnRtl = True Then
            lblHeightM.RightToLeft = RightToLeft.Yes
        Else : lblHeightM.RightToLeft = RightToLeft.No
        End If
        ' fraTZ spans y 333 to 489 and holds nested frames. Every control inside it uses
        ' coordinates relative to fraTZ, or to the nested frame it sits in.
        setsize(8, 333, 218, 156, FontSize, ClientSize.Width, TempPoint, TempSize)
        fraTZ.Location = TempPoint
        fraTZ.Size = TempSize
        fraTZ.Font = MyFont
        If blnRtl = True Then
            fraTZ.RightToLeft = RightToLeft.Yes
        Else : fraTZ.RightToLeft = RightToLeft.No
        End If
        ' txtTZ spans x 8 to 73, the same area as the hour and minute boxes below (8–41 and
        ' 50–75). lblTZ2 shares its rectangle at x 75 with lblTZM, so the single-field form and
        ' the split form of the offset overlap, as the coordinates do.
        setsize(8, 16, 65, 20, FontSize, fraTZ.Width, TempPoint, TempSize)
        txtTZ.Location = TempPoint
        txtTZ.Size = TempSize
        txtTZ.Font = MyFont
        If blnRtl = True Then
            txtTZ.RightToLeft = RightToLeft.Yes
        Else : txtTZ.RightToLeft = RightToLeft.No
        End If
        setsize(75, 17, 9, 17, FontSize, fraTZ.Width, TempPoint, TempSize)
        lblTZ2.Location = TempPoint
        lblTZ2.Size = TempSize
        lblTZ2.Font = MyFont
        If blnRtl = True Then
            lblTZ2.RightToLeft = RightToLeft.Yes
        Else : lblTZ2.RightToLeft = RightToLeft.No
        End If
        setsize(8, 16, 33, 20, FontSize, fraTZ.Width, TempPoint, TempSize)
        txtTZH.Location = TempPoint
        txtTZH.Size = TempSize
        txtTZH.Font = MyFont
        If blnRtl = True Then
            txtTZH.RightToLeft = RightToLeft.Yes
        Else : txtTZH.RightToLeft = RightToLeft.No
        End If
        setsize(41, 17, 9, 17, FontSize, fraTZ.Width, TempPoint, TempSize)
        lblTZH.Location = TempPoint
        lblTZH.Size = TempSize
        lblTZH.Font = MyFont
        If blnRtl = True Then
            lblTZH.RightToLeft = RightToLeft.Yes
        Else : lblTZH.RightToLeft = RightToLeft.No
        End If
        setsize(50, 16, 25, 20, FontSize, fraTZ.Width, TempPoint, TempSize)
        txtTZM.Location = TempPoint
        txtTZM.Size = TempSize
        txtTZM.Font = MyFont
        If blnRtl = True Then
            txtTZM.RightToLeft = RightToLeft.Yes
        Else : txtTZM.RightToLeft = RightToLeft.No
        End If
        setsize(75, 17, 9, 17, FontSize, fraTZ.Width, TempPoint, TempSize)
        lblTZM.Location = TempPoint
        lblTZM.Size = TempSize
        lblTZM.Font = MyFont
        If blnRtl = True Then
            lblTZM.RightToLeft = RightToLeft.Yes
        Else : lblTZM.RightToLeft = RightToLeft.No
        End If
        ' fraAhead sits under the offset fields, in the left column of fraTZ. Its two options are
        ' 25 units apart and are measured against fraAhead's width, which is set just above.
        setsize(8, 44, 113, 66, FontSize, fraTZ.Width, TempPoint, TempSize)
        fraAhead.Location = TempPoint
        fraAhead.Size = TempSize
        fraAhead.Font = MyFont
        If blnRtl = True Then
            fraAhead.RightToLeft = RightToLeft.Yes
        Else : fraAhead.RightToLeft = RightToLeft.No
        End If
        setsize(8, 16, 97, 17, FontSize, fraAhead.Width, TempPoint, TempSize)
        optAhead.Location = TempPoint
        optAhead.Size = TempSize
        optAhead.Font = MyFont
        If blnRtl = True Then
            optAhead.RightToLeft = RightToLeft.Yes
        Else : optAhead.RightToLeft = RightToLeft.No
        End If
        setsize(8, 41, 97, 17, FontSize, fraAhead.Width, TempPoint, TempSize)
        optBehind.Location = TempPoint
        optBehind.Size = TempSize
        optBehind.Font = MyFont
        If blnRtl = True Then
            optBehind.RightToLeft = RightToLeft.Yes
        Else : optBehind.RightToLeft = RightToLeft.No
        End If
        ' fraDST and fraAutoTZ form the right column of fraTZ, at y 8 and y 82. Each is 66 high,
        ' like fraAhead, and each holds two options at inner y 16 and 41.
        setsize(129, 8, 81, 66, FontSize, fraTZ.Width, TempPoint, TempSize)
        fraDST.Location = TempPoint
        fraDST.Size = TempSize
        fraDST.Font = MyFont
        If blnRtl = True Then
            fraDST.RightToLeft = RightToLeft.Yes
        Else : fraDST.RightToLeft = RightToLeft.No
        End If
        ' Uses fraDST.Width, so fraDST has to be sized before its options.
        setsize(8, 16, 65, 17, FontSize, fraDST.Width, TempPoint, TempSize)
        optST.Location = TempPoint
        optST.Size = TempSize
        optST.Font = MyFont
        If blnRtl = True Then
            optST.RightToLeft = RightToLeft.Yes
        Else : optST.RightToLeft = RightToLeft.No
        End If
        setsize(8, 41, 65, 17, FontSize, fraDST.Width, TempPoint, TempSize)
        optDST.Location = TempPoint
        optDST.Size = TempSize
        optDST.Font = MyFont
        If blnRtl = True Then
            optDST.RightToLeft = RightToLeft.Yes
        Else : optDST.RightToLeft = RightToLeft.No
        End If
        setsize(129, 82, 81, 66, FontSize, fraTZ.Width, TempPoint, TempSize)
        fraAutoTZ.Location = TempPoint
        fraAutoTZ.Size = TempSize
        fraAutoTZ.Font = MyFont
        If blnRtl = True Then
            fraAutoTZ.RightToLeft = RightToLeft.Yes
        Else : fraAutoTZ.RightToLeft = RightToLeft.No
        End If
        ' Uses fraAutoTZ.Width, so fraAutoTZ has to be sized before its options.
        setsize(8, 16, 65, 17, FontSize, fraAutoTZ.Width, TempPoint, TempSize)
        optAuto.Location = TempPoint
        optAuto.Size = TempSize
        optAuto.Font = MyFont
        If blnRtl = True Then
            optAuto.RightToLeft = RightToLeft.Yes
        Else : optAuto.RightToLeft = RightToLeft.No
        End If
        setsize(8, 41, 65, 17, FontSize, fraAutoTZ.Width, TempPoint, TempSize)
        optManual.Location = TempPoint
        optManual.Size = TempSize
        optManual.Font = MyFont
        If blnRtl = True Then
            optManual.RightToLeft = RightToLeft.Yes
        Else : optManual.RightToLeft = RightToLeft.No
        End If
        ' The buttons end at y 519, leaving 6 design units before the 525 height that the
        ' height-based scale divides by. They are 26 units high: Mono draws no caption on a
        ' button under 22 pixels.
        setsize(77, 493, 57, 26, FontSize, ClientSize.Width, TempPoint, TempSize)
        cmdDefault.Location = TempPoint
        cmdDefault.Size = TempSize
        cmdDefault.Font = MyFont
        If blnRtl = True Then
            cmdDefault.RightToLeft = RightToLeft.Yes
        Else : cmdDefault.RightToLeft = RightToLeft.No
        End If
        ' The three buttons are 57 wide with 8-unit gaps: 77–134, 142–199 and 207–264. That
        ' right-aligns them to the same 264 edge as the frames above.
        setsize(142, 493, 57, 26, FontSize, ClientSize.Width, TempPoint, TempSize)
        cmdCancel.Location = TempPoint
        cmdCancel.Size = TempSize
        cmdCancel.Font = MyFont
        If blnRtl = True Then
            cmdCancel.RightToLeft = RightToLeft.Yes
        Else : cmdCancel.RightToLeft = RightToLeft.No
        End If
        setsize(207, 493, 57, 26, FontSize, ClientSize.Width, TempPoint, TempSize)
        cmdOK.Location = TempPoint
        cmdOK.Size = TempSize
        cmdOK.Font = MyFont
        If blnRtl = True Then
            cmdOK.RightToLeft = RightToLeft.Yes
        Else : cmdOK.RightToLeft = RightToLeft.No
        End If
    End Sub
    ''' <summary>
    ''' Each resize re-runs the full layout, including a new font, so the controls follow every size
    ''' change.
    ''' </summary>
    Private Sub frmLocation_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        MyRedraw()
    End Sub
    ''' <summary>
    ''' Runs on both showing and hiding. On hiding, MyRedraw's Visible check stops it at once. On
    ''' showing, it applies the layout that was skipped while the form was hidden.
    ''' </summary>
    Private Sub frmLocation_VisibleChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.VisibleChanged
        MyRedraw()
    End Sub

End Class
