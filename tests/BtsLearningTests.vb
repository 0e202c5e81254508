''' <summary>
''' Builds a learning run by hand and checks its defaults and sizes: a child node is linked under a
''' root, the child gets a series with one attribute and one outlier, and the run gets a covariate.
''' </summary>
Public Class BtsLearningTests

    <Fact>
    Public Sub ModelsALearningRun()
        Dim run As New BtsLearningCls(1, 36, 36, 12, False, 0, 0, 0, TsSamplingEnum.Month,
                                      BtsGlobalMethodEnum.models_competition, String.Empty, 0)
        ' The series counter starts at -1, so the first increment gives ID 0.
        Assert.Equal(-1, run.IDcounterTS)
        Assert.Empty(run.Nodes)
        Assert.Empty(run.CovariatesDictionary)
        Assert.Empty(run.EnabledOutputs)

        Dim root As New NodeCls("Total", 1, Nothing, New List(Of Integer), BtsLearningCls.CONFIDENCE_PCT_DEF, 0)
        Dim child As New NodeCls("Italy", 2, root, New List(Of Integer), BtsLearningCls.CONFIDENCE_PCT_DEF, 0)
        run.Nodes.Add(root)
        run.Nodes.Add(child)
        ' A root node reports parent ID 0, and a child takes its parent's NodeID.
        Assert.Equal(0, root.ParentNodeID)
        Assert.Equal(root.NodeID, child.ParentNodeID)
        Assert.Empty(child.TsList)

        Dim ts As New TsCls(0, child, child.NodeID, root, child.ParentNodeID,
                            run.LastLoadedPeriod, run.PeriodsNrForecast, 3)
        Assert.Empty(ts.Attributes)
        ts.Attributes.Add(New AttributeCls With {.TsDataType = TsDataTypeEnum.int, .Value = 4})
        ts.Outliers = New List(Of OutlierType) From {
            New OutlierType With {.Nature = OutlierNatureEnum.ValorePuntuale, .EventPeriodIDs = New List(Of Integer) From {5}}}
        child.TsList.Add(ts)
        ' ObservedValues is sized by LastLoadedPeriod, 36 here, and a last argument of 3 gives
        ' four entity members.
        Assert.Equal(36, ts.ObservedValues.Length)
        Assert.Equal(4, ts.EntitiesMember.Length)

        Dim covariate As New CovariateCls(run.LastLoadedPeriod)
        run.CovariatesDictionary(7) = covariate
        ' A new covariate holds 36 zeros, one for each loaded period.
        Assert.Equal(New Double(35) {}, covariate.tsCovariate)
        Assert.Equal(2, covariate.MaxLag)

        run.EnabledOutputs.Add(BeamWriteToEnum.Forecast)
    End Sub

End Class
