''' <summary>
''' Holds one series of actual values and default forecasts; Exec derives the forecast values and
''' the interval width from the defaults.
''' </summary>
Public Class BtsForecast

    ''' <summary>
    ''' Actual value array (timeseries)
    ''' </summary>
    ''' <remarks></remarks>
    Public Actual As Double()

    ''' <summary>
    ''' Forecast default value (timeseries)
    ''' </summary>
    ''' <remarks></remarks>
    Public ForecastDefault As Double()

    ''' <summary>
    ''' Forecast values or user selected (timeseries)
    ''' </summary>
    ''' <remarks></remarks>
    Public ForecastValues As Double()

    ''' <summary>
    ''' Forecast delta value for interval calculation (timeseries)
    ''' </summary>
    ''' <remarks></remarks>
    Public ForecastDelta As Double()

    ''' <summary>
    ''' Numbef of periods per year
    ''' </summary>
    ''' <remarks></remarks>
    Public PeriodsPerYear As Integer
        Public ActualPerriodsNr As Integer
        Public ForecastPeriodsNr As Integer
        Public ConfidencePct As Short
        Public ErrorValue As Double

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="_Actual">Actual value array (timeseries)</param>
        ''' <param name="_ForecastDefault">Forecast default value (timeseries)</param>
        ''' <param name="_PeriodsPerYear">Numbef of periods per year</param>
        Public Sub New(ByVal _Actual() As Double, ByVal _ForecastDefault() As Double, ByVal _PeriodsPerYear As Integer, ByVal _ConfidencePct As Short)
            ConfidencePct = _ConfidencePct
            Actual = _Actual
            ForecastDefault = _ForecastDefault
            ' Both period counts are taken once here, so assigning new arrays to Actual or
            ' ForecastDefault later leaves them stale.
            ActualPerriodsNr = Actual.Length
            ForecastPeriodsNr = ForecastDefault.Length
            PeriodsPerYear = _PeriodsPerYear
        End Sub

        ''' <summary>
        ''' Each call allocates fresh ForecastValues and ForecastDelta arrays, so a reference kept
        ''' from an earlier call still holds the old values.
        ''' </summary>
        Public Sub Exec(ByVal TrendOnly As Boolean)

            ReDim ForecastValues(ForecastPeriodsNr - 1)
            ReDim ForecastDelta(ForecastPeriodsNr - 1)

            ' Copying keeps later edits to ForecastValues from changing ForecastDefault.
            Array.Copy(ForecastDefault, ForecastValues, ForecastPeriodsNr)
            For i As Integer = 0 To ForecastPeriodsNr - 1
                ' The interval width is a tenth of the default value: 250 gives 25, -40 gives -4
                ' and 0 gives 0.
                ForecastDelta(i) = ForecastDefault(i) / 10
            Next

        End Sub

    End Class
