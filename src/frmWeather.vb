Option Strict Off
Option Explicit On

Friend Class frmWeather
    Inherits System.Windows.Forms.Form
    ' The weather used by the calculations. It is a form in name only: the program reaches its
    ' members through the default instance.

    ''' <summary>
    ''' The temperature (°C), pressure (mbar) and relative humidity (%) at the UT day number dblFix,
    ''' from the climate in udtWeather.udtClimate at the place udtLocation. Each is the mean, plus
    ''' half the annual range times a seasonal cosine that peaks in late July north of the equator
    ''' and in late January south of it, plus a daily term in local mean solar time: temperature
    ''' peaks at 15:00 and bottoms at 03:00, humidity does the opposite, and pressure swings twice
    ''' a day with peaks at 10:00 and 22:00. The results are clamped to TMin..TMax, PMin..PMax and
    ''' HMin..HMax. blnValid ends False, with udtWeatherNow unchanged, only when dblFix is not a
    ''' number or its magnitude exceeds FixMax.
    ''' </summary>
    Friend Sub GetWeatherNow(ByRef dblFix As Double, ByRef udtWeatherNow As WeatherNow, ByRef blnValid As Boolean)
        Const dblWarmFix As Double = 730326         ' 2000 July 25, the warm season in the north
        Const dblYear As Double = 365.2422          ' tropical year, days
        Const dblWarmHour As Double = 15            ' hour of the warmest time of day
        Const dblPressureHour As Double = 10        ' hour of the morning peak of pressure
        Dim dblSeason, dblLocalTime, dblDay, dblPressureDay As Double
        On Error GoTo ErrHndl
        blnValid = True
        If Double.IsNaN(dblFix) OrElse Math.Abs(dblFix) > FixMax Then
            Err.Raise(vbObjectError + 1, "frmWeather.GetWeatherNow", "Date out of range: " & dblFix)
        End If

        ' +1 in the warm season, -1 in the cold season; the south is half a year later
        dblSeason = Math.Cos(TwoPi * (dblFix - dblWarmFix) / dblYear)
        If udtLocation.dblLatitude < 0 Then dblSeason = -dblSeason
        ' local mean solar time as a fraction of a day, then +1 at 15:00 and -1 at 03:00
        dblLocalTime = Frac(dblFix + udtLocation.dblLongitude / 360)
        dblDay = Math.Cos(TwoPi * (dblLocalTime - dblWarmHour / 24))
        dblPressureDay = Math.Cos(2 * TwoPi * (dblLocalTime - dblPressureHour / 24))

        With udtWeather.udtClimate
            udtWeatherNow.dblTemperature = .udtTemperature.dblMean + .udtTemperature.dblAnnualRange / 2 * dblSeason + .udtTemperature.dblDailyRange / 2 * dblDay
            udtWeatherNow.dblPressure = .udtPressure.dblMean + .udtPressure.dblAnnualRange / 2 * dblSeason + .udtPressure.dblDailyRange / 2 * dblPressureDay
            udtWeatherNow.dblHumidity = .udtHumidity.dblMean + .udtHumidity.dblAnnualRange / 2 * dblSeason - .udtHumidity.dblDailyRange / 2 * dblDay
        End With

        ' keep to the limits the rest of the program accepts
        udtWeatherNow.dblTemperature = Math.Min(Math.Max(udtWeatherNow.dblTemperature, TMin), TMax)
        udtWeatherNow.dblPressure = Math.Min(Math.Max(udtWeatherNow.dblPressure, PMin), PMax)
        udtWeatherNow.dblHumidity = Math.Min(Math.Max(udtWeatherNow.dblHumidity, HMin), HMax)
        Exit Sub

ErrHndl:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(Err.Number & vbTab & Err.Source & vbTab & Err.Description)
            Err.Raise(Err.Number) 'Pass the error back up to the calling routine; it will call its own error handler
        End If
    End Sub

    ''' <summary>
    ''' Takes the weather of the place udtThisLocation: the climate of its neighbourhood, or, for a
    ''' place given by coordinates, that of its country's first neighbourhood.
    ''' </summary>
    Friend Sub WeatherFromLocation(ByRef udtThisLocation As Location)
        Dim intCountry, intCity, intNeighborhood As Short
        For intCountry = 0 To udtLocationData.intNStatesCountries - 1
            With udtLocationData.udtCountryState(intCountry)
                If .strCountryState(intLanguage) = udtThisLocation.strCountryState(intLanguage) Then
                    udtWeather.udtBasis = WeatherBasis.GlobalW
                    udtWeather.udtClimate = .udtCity(0).udtNeighborhood(0).udtLocalClimate
                    For intCity = 0 To .intNCities - 1
                        For intNeighborhood = 0 To .udtCity(intCity).intNNeighborhoods - 1
                            If udtThisLocation.blnNameValid And .udtCity(intCity).strCity(intLanguage) = udtThisLocation.strTownCity(intLanguage) And _
                                .udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(intLanguage) = udtThisLocation.strNeighborhood(intLanguage) Then
                                udtWeather.udtBasis = WeatherBasis.LocalW
                                udtWeather.udtClimate = .udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate
                            End If
                        Next
                    Next
                End If
            End With
        Next
    End Sub
End Class
