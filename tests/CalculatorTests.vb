''' <summary>
''' Tests call the plug-in the way the host does, through ICalculator.ICalculator on a new
''' Calculator, with each test building its own CalculationContext from Mix1 measures and reading
''' each sample's "Res" through SampleRes. Together they set the expected contract: ten reagent
''' results in a fixed order, all 0.0, and one result per processed sample, in processed order. A
''' sample's Res is expected to be its processed Green Ct plus Yellow Ct when both are nonzero, and
''' 0.0 otherwise. One test calls ExecuteCalculate directly with RunResultsData built by hand, and
''' another expects a non-Double() FluorescenceValues entry to throw InvalidCastException.
''' </summary>
Public Class CalculatorTests

    ''' <summary>
    ''' Assert.Equal compares this array element by element with ReagentResults.Keys, so the names
    ''' are expected to come back in exactly this order.
    ''' </summary>
    Private Shared ReadOnly ReagentNames As String() = {"pko1", "pko2", "oko", "k1", "k2", "k3", "b1", "b2", "b3", "k_minus"}

    ' The host's call: a New Calculator.Calculator used as ICalculator.ICalculator.
    Private Shared Function Calculate(context As CalculationContext) As ResultContext
        Dim plugIn As ICalculator.ICalculator = New Calculator.Calculator
        Return plugIn.Calculate(context)
    End Function

    ' A measure with point Mix1 holding a Green and a Yellow channel with their Ct, where given.
    Private Shared Function Mix1(Optional green As Object = Nothing, Optional yellow As Object = Nothing) As MeasureContext
        Dim measure As New MeasureContext
        Dim point As New PointContext
        measure.Points.Add("Mix1", point)
        ' A channel whose Ct is Nothing is left out entirely, which is how the tests model a
        ' missing Ct. A boxed 0.0 is not Nothing, so Mix1(0.0, 20.0) still adds Green with Ct 0.0.
        For Each channel In {("Green", green), ("Yellow", yellow)}
            If channel.Item2 IsNot Nothing Then
                point.Channels.Add(channel.Item1, New ChannelContext)
                point.Channels(channel.Item1).Values.Add("Ct", channel.Item2)
            End If
        Next
        Return measure
    End Function

    Private Shared Function SampleRes(results As ResultContext) As Object()
        Return results.SamplesResults.Select(Function(r) r.TestResults("Res")).ToArray()
    End Function

    <Fact>
    Public Sub Calculate_ReturnsTheTenReagentResultsThenOneResultPerProcessedSample()
        Dim context As New CalculationContext
        context.ProcessedMeasuredValues.ReagentValues.Add("k1", Mix1(22.4, 23.0))
        context.ProcessedMeasuredValues.Samples.Add(Mix1(24.5, 26.1))

        Dim results = Calculate(context)

        Assert.Equal(ReagentNames, results.ReagentResults.Keys)
        Assert.All(results.ReagentResults.Values, Sub(r) Assert.Equal(0.0, r.TestResults("Res")))
        ' The expected value is written as the same sum so that it rounds exactly as an addition
        ' of 24.5 and 26.1 does. Reagent k1 is expected to stay 0.0 even though it has Ct values.
        Assert.Equal(New Object() {24.5 + 26.1}, SampleRes(results))
    End Sub

    <Fact>
    Public Sub ExecuteCalculate_SumsTheProcessedGreenAndYellowCt()
        Dim processed As New Calculator.Calculator.RunResultsData
        ReDim processed.Samples(1) ' one sample and the trailing empty slot
        processed.Samples(0) = New Calculator.Calculator.MeasureData
        processed.Samples(0).Mix1.Green.Ct = 24.5
        processed.Samples(0).Mix1.Yellow.Ct = 26.1

        ' Only the processed data, the second argument, holds the sample. The other two arguments
        ' are empty.
        Dim result = New Calculator.Calculator().ExecuteCalculate(New Calculator.Calculator.RunResultsData, processed, New Calculator.Calculator.RunResultsData)

        Assert.Equal(24.5 + 26.1, result.Samples(0).Res)
    End Sub

    <Fact>
    Public Sub SampleRes_IsTheProcessedSumOnlyWhenBothCtsAreNonzero()
        Dim context As New CalculationContext
        ' Source and filtered get four samples with Ct 1.0 and 2.0. If those sets were read, the
        ' results would differ from the expected values.
        For Each measured In {context.SourceMeasuredValues, context.FilteredMeasuredValues}
            For sample = 1 To 4
                measured.Samples.Add(Mix1(1.0, 2.0))
            Next
        Next
        context.ProcessedMeasuredValues.Samples.Add(Mix1(10.0, 20.0))
        context.ProcessedMeasuredValues.Samples.Add(Mix1(green:=10.0))
        context.ProcessedMeasuredValues.Samples.Add(Mix1(yellow:=20.0))
        context.ProcessedMeasuredValues.Samples.Add(Mix1(0.0, 20.0))

        ' Trace: 10.0+20.0 gives 30.0; the second sample lacks Yellow; the third lacks Green; the
        ' fourth has Green 0.0. The last three therefore all expect 0.0.
        Assert.Equal(New Object() {30.0, 0.0, 0.0, 0.0}, SampleRes(Calculate(context)))
    End Sub

    <Fact>
    Public Sub SampleWithoutMix1_StillTakesItsPlace()
        Dim context As New CalculationContext
        context.ProcessedMeasuredValues.Samples.Add(Mix1(1.0, 2.0))
        ' An empty MeasureContext has no Mix1 point. Its 0.0 keeps its place, so the third
        ' sample's 3.0+4.0=7.0 stays at index 2.
        context.ProcessedMeasuredValues.Samples.Add(New MeasureContext)
        context.ProcessedMeasuredValues.Samples.Add(Mix1(3.0, 4.0))

        Assert.Equal(New Object() {3.0, 0.0, 7.0}, SampleRes(Calculate(context)))
    End Sub

    <Fact>
    Public Sub SampleResultCount_FollowsTheProcessedSet()
        Dim context As New CalculationContext
        For sample = 1 To 3
            context.SourceMeasuredValues.Samples.Add(Mix1(1.0, 2.0))
        Next
        context.FilteredMeasuredValues.Samples.Add(Mix1(1.0, 2.0))
        context.ProcessedMeasuredValues.Samples.Add(Mix1(1.0, 2.0))
        context.ProcessedMeasuredValues.Samples.Add(Mix1(1.0, 2.0))

        ' Source holds three samples and filtered holds one, yet two results are expected,
        ' matching the two processed samples.
        Assert.Equal(2, Calculate(context).SamplesResults.Count)
    End Sub

    <Fact>
    Public Sub FluorescenceValues_ThatAreNotADoubleArray_MakeCalculateThrow()
        Dim context As New CalculationContext
        Dim sample = Mix1(24.5, 26.1)
        ' The Ct values alone are valid, so this Integer() entry is the only thing that can make
        ' Calculate throw InvalidCastException.
        sample.Points("Mix1").Channels("Green").Values.Add("FluorescenceValues", New Integer() {1, 2, 3})
        context.ProcessedMeasuredValues.Samples.Add(sample)

        Assert.Throws(Of InvalidCastException)(Function() Calculate(context))
    End Sub

End Class
