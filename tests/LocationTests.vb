Public Class LocationTests

    Public Sub New()
        Start()
    End Sub

    <Fact>
    Public Sub PlaceChosenByNameBringsItsPositionZoneAndWeather()
        ' as the location dialog's OK and the main window take a place from the database
        Dim blnValid As Boolean
        frmLocation.GetPositionFromName("Australia", "Sydney", "Observatory Hill", blnValid, udtLocation, True)
        Assert.True(blnValid)
        frmLocation.EvaluateLoc(udtLocation)
        frmWeather.WeatherFromLocation(udtLocation)
        Assert.Equal(-33.86, udtPosition.dblLatitude, 6)
        blnDMSMode = False
        ' southern summer: daylight saving, 11 h ahead of UT
        dblDate = Fix(2026, 12, 15)
        dblTime = 0
        Assert.Equal("Location: Observatory Hill, Sydney, Australia" & vbNewLine & "33.86° S" & vbNewLine & "151.205° E" & vbNewLine &
                     "Height 40 m, time zone 11 h ahead of UT", frmLocation.WriteLocation(blnValid, udtLocation))
        Assert.True(blnValid)
        ' warmer in January than in July, and by day than by night
        Dim udtJanuary, udtJuly, udtNight As WeatherNow
        frmWeather.GetWeatherNow(Fix(2027, 1, 20) + 0.17, udtJanuary, blnValid)
        frmWeather.GetWeatherNow(Fix(2026, 7, 20) + 0.17, udtJuly, blnValid)
        frmWeather.GetWeatherNow(Fix(2027, 1, 20) + 0.67, udtNight, blnValid)
        Assert.True(udtJanuary.dblTemperature > udtJuly.dblTemperature + 5)
        Assert.True(udtJanuary.dblTemperature > udtNight.dblTemperature + 3)
        Assert.True(udtJanuary.dblHumidity < udtNight.dblHumidity)
        ' a place given by coordinates gets its country's climate
        frmLocation.GetPositionFromName("Israel", "Jerusalem", "Temple Mount", blnValid, udtLocation, True)
        udtLocation.blnNameValid = False
        frmWeather.WeatherFromLocation(udtLocation)
        frmWeather.GetWeatherNow(Fix(2026, 7, 20) + 0.5, udtJuly, blnValid)
        frmWeather.GetWeatherNow(Fix(2027, 1, 20) + 0.5, udtJanuary, blnValid)
        Assert.True(udtJuly.dblTemperature > udtJanuary.dblTemperature + 5)
        ' in the dialog, by name: another city of the country brings its own position
        Using frmDialog As New frmLocation
            frmDialog.Show()
            frmDialog.optName.Checked = True
            frmDialog.cboCountry.SelectedIndex = frmDialog.cboCountry.FindStringExact("United Kingdom")
            frmDialog.cboCity.SelectedIndex = frmDialog.cboCity.FindStringExact("London")
            frmDialog.cmdOK.PerformClick()
        End Using
        Assert.Equal("Greenwich", udtLocation.strNeighborhood(0))
        Assert.Equal(51.4779, udtLocation.dblLatitude, 4)
    End Sub

    <Fact>
    Public Sub UnknownNamesAndBadHistoriesAreRefused()
        Dim blnValid As Boolean
        Dim udtPlace As Location
        Dim intShown As Integer = intMessages
        frmLocation.GetPositionFromName("Atlantis", "Poseidonia", "Temple", blnValid, udtPlace, True)
        Assert.False(blnValid)
        frmLocation.GetPositionFromName("Israel", "Jerusalem", "Nowhere", blnValid, udtPlace, True)
        Assert.False(blnValid)
        ' a daylight-saving end on 31 April
        frmLocation.GetPositionFromName("Israel", "Jerusalem", "Temple Mount", blnValid, udtPlace, True)
        udtPlace.udtTZ(1).udtDSTEnd.intMonthNo = 4
        udtPlace.udtTZ(1).udtDSTEnd.intDate = 31
        frmLocation.CheckTZHistory("test", udtPlace.intNTZ, udtPlace.udtTZ, blnValid)
        Assert.False(blnValid)
        ' a country that is not in the database has no zone history to take
        udtPlace.strCountryState(0) = "Atlantis"
        frmLocation.SetTZHistory(dblDate, blnValid, udtPlace)
        Assert.False(blnValid)
        ' the dialog opened on such a place starts from the first country of the database
        udtLocation.strCountryState(0) = "Atlantis"
        Using frmDialog As New frmLocation
            frmDialog.Show()
            Assert.Equal("Israel", frmDialog.cboCountry.Text)
            frmDialog.cmdCancel.PerformClick()
        End Using
        ' each refusal was told to the user
        Assert.True(intMessages >= intShown + 6)
    End Sub

    <Fact>
    Public Sub DialogTakesWhatTheUserChanges()
        ' by coordinates in decimal degrees, then North switched to South alone
        Using frmDialog As New frmLocation
            frmDialog.Show()
            frmDialog.optlatlong.Checked = True
            frmDialog.optDeg.Checked = True
            frmDialog.cmdOK.PerformClick()
        End Using
        Using frmDialog As New frmLocation
            frmDialog.Show()
            frmDialog.optDeg.Checked = True
            frmDialog.optSouth.Checked = True
            frmDialog.cmdOK.PerformClick()
        End Using
        Assert.Equal(-31.776, udtLocation.dblLatitude, 6)
        ' an empty box, or a number out of range, is told to the user, and the place is kept
        Dim intShown As Integer = intMessages
        Using frmDialog As New frmLocation
            frmDialog.Show()
            frmDialog.txtHeight.Text = ""
            frmDialog.cmdOK.PerformClick()
            frmDialog.txtHeight.Text = "728"
            frmDialog.optDMS.Checked = True
            frmDialog.txtLatMin.Text = "46000"
            frmDialog.cmdOK.PerformClick()
            Assert.True(frmDialog.Visible)
            frmDialog.cmdCancel.PerformClick()
        End Using
        Assert.True(intMessages >= intShown + 2)
        Assert.Equal(728, udtLocation.dblHeight)
    End Sub

    <Fact>
    Public Sub DefaultButtonRestoresTheTempleMount()
        ' from a cleared box, and from a number out of range
        Using frmDialog As New frmLocation
            frmDialog.Show()
            frmDialog.txtHeight.Text = ""
            frmDialog.cmdDefault.PerformClick()
            Assert.Equal("728", frmDialog.txtHeight.Text)
            frmDialog.txtLatMin.Text = "46000"
            frmDialog.cmdDefault.PerformClick()
            Assert.Equal("46", frmDialog.txtLatMin.Text)
            frmDialog.cmdCancel.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub DialogFitsItsWindow()
        ' a window a little wider than the design's shape keeps its buttons inside
        Using frmDialog As New frmLocation
            frmDialog.Show()
            frmDialog.ClientSize = New Drawing.Size(300, 525)
            Assert.True(frmDialog.cmdOK.Bottom <= frmDialog.ClientSize.Height)
            frmDialog.cmdCancel.PerformClick()
        End Using
    End Sub
End Class
