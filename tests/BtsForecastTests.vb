''' <summary>
''' Checks that Exec fills ForecastValues from the defaults and sets each ForecastDelta to a tenth
''' of its value, so 250 gives 25 and -40 gives -4.
''' </summary>
Public Class BtsForecastTests

    <Fact>
    Public Sub ExecCopiesDefaultsAndTakesATenthAsDelta()
        Dim forecast As New BtsForecast({100, 120}, {250, -40, 0}, 12, BtsLearningCls.CONFIDENCE_PCT_DEF)

        forecast.Exec(False)

        Assert.Equal(New Double() {250, -40, 0}, forecast.ForecastValues)
        Assert.Equal(New Double() {25, -4, 0}, forecast.ForecastDelta)
        ' Changing a result leaves ForecastDefault at 250, and each Exec call builds new arrays.
        forecast.ForecastValues(0) = 1
        Assert.Equal(250.0, forecast.ForecastDefault(0))

        Dim firstValues = forecast.ForecastValues
        Dim firstDelta = forecast.ForecastDelta
        forecast.Exec(False)
        Assert.NotSame(firstValues, forecast.ForecastValues)
        Assert.NotSame(firstDelta, forecast.ForecastDelta)
        Assert.Equal(New Double() {250, -40, 0}, forecast.ForecastValues)
    End Sub

End Class
