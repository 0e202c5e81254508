''' <summary>
''' Example caller: builds a learning run with one node and its series, then forecasts the series.
''' Arguments: periods per year, actual values and default forecast values, comma-separated.
''' </summary>
Module Program

    Sub Main(args As String())
        Dim periodsPerYear = Integer.Parse(args(0))
        Dim actual = Array.ConvertAll(args(1).Split(","c), AddressOf Double.Parse)
        Dim defaults = Array.ConvertAll(args(2).Split(","c), AddressOf Double.Parse)

        Dim run As New BtsLearningCls(1, actual.Length, actual.Length, defaults.Length, False, 0, 0, 0,
                                      TsSamplingEnum.Unknown, BtsGlobalMethodEnum.models_competition, String.Empty, 0)
        run.ConfidencePct = BtsLearningCls.CONFIDENCE_PCT_DEF

        Dim root As New NodeCls("Total", 1, Nothing, New List(Of Integer), run.ConfidencePct, 0)
        run.Nodes.Add(root)
        run.IDcounterTS += 1
        Dim ts As New TsCls(run.IDcounterTS, root, root.NodeID, Nothing, root.ParentNodeID,
                            run.LastLoadedPeriod, run.PeriodsNrForecast, 0)
        Array.Copy(actual, ts.ObservedValues, actual.Length)
        root.TsList.Add(ts)

        Dim forecast As New BtsForecast(ts.ObservedValues, defaults, periodsPerYear, run.ConfidencePct)
        forecast.Exec(False)
        For i As Integer = 0 To forecast.ForecastPeriodsNr - 1
            Console.WriteLine($"{i + 1} {forecast.ForecastValues(i)} {forecast.ForecastDelta(i)}")
        Next
    End Sub

End Module
