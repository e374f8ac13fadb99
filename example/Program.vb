' Does the host program's part and no more: fills a CalculationContext from a JSON measurements
' file, calls the plug-in through ICalculator.ICalculator and prints the results it returns.
Module Program

    Sub Main(args As String())
        Dim context As New CalculationContext
        ' Each key is a root property name in the JSON file, and each value is the context's own
        ' MeasuredValues instance, so Fill writes straight into the context that is later passed
        ' to Calculate.
        Dim sets As New Dictionary(Of String, MeasuredValues) From {
            {"SourceMeasuredValues", context.SourceMeasuredValues},
            {"ProcessedMeasuredValues", context.ProcessedMeasuredValues},
            {"FilteredMeasuredValues", context.FilteredMeasuredValues}}
        ' args(0) is the path of the measurements file, so running with no argument throws before
        ' anything is read.
        Using document = JsonDocument.Parse(File.ReadAllText(args(0)))
            Dim measured As JsonElement
            For Each entry In sets
                ' A set that is absent from the file stays empty.
                If document.RootElement.TryGetProperty(entry.Key, measured) Then Fill(entry.Value, measured)
            Next
        End Using

        Dim plugIn As ICalculator.ICalculator = New Calculator.Calculator
        Dim results = plugIn.Calculate(context)

        ' The "Res" indexer throws KeyNotFoundException for a result that lacks that key.
        For Each reagent In results.ReagentResults
            Console.WriteLine(String.Format(CultureInfo.InvariantCulture, "{0} Res {1}", reagent.Key, reagent.Value.TestResults("Res")))
        Next
        ' Samples are printed numbered from 1, so SamplesResults(0) appears as "Sample 1".
        For index = 0 To results.SamplesResults.Count - 1
            Console.WriteLine(String.Format(CultureInfo.InvariantCulture, "Sample {0} Res {1}", index + 1, results.SamplesResults(index).TestResults("Res")))
        Next
    End Sub

    Private Sub Fill(target As MeasuredValues, source As JsonElement)
        Dim part As JsonElement
        If source.TryGetProperty("ReagentValues", part) Then
            ' Reagents are keyed by their JSON property name, so a repeated name makes
            ' Dictionary.Add throw ArgumentException.
            For Each reagent In part.EnumerateObject()
                target.ReagentValues.Add(reagent.Name, ToMeasure(reagent.Value))
            Next
        End If
        If source.TryGetProperty("Samples", part) Then
            ' Samples keep the order of the JSON array.
            For Each sample In part.EnumerateArray()
                target.Samples.Add(ToMeasure(sample))
            Next
        End If
    End Sub

    ' point -> channel -> value name; a number becomes a Double, an array of numbers a Double().
    Private Function ToMeasure(source As JsonElement) As MeasureContext
        Dim measure As New MeasureContext
        For Each point In source.EnumerateObject()
            measure.Points.Add(point.Name, New PointContext)
            For Each channel In point.Value.EnumerateObject()
                measure.Points(point.Name).Channels.Add(channel.Name, New ChannelContext)
                For Each value In channel.Value.EnumerateObject()
                    ' Example: "Mix1":{"Green":{"Ct":24.5,"FluorescenceValues":[1,2]}} stores Ct
                    ' as the Double 24.5 and FluorescenceValues as the Double() {1.0, 2.0}. CObj
                    ' gives both branches of If the common type Object. A string or any other
                    ' non-number makes GetDouble throw InvalidOperationException.
                    measure.Points(point.Name).Channels(channel.Name).Values.Add(value.Name,
                        If(value.Value.ValueKind = JsonValueKind.Array,
                           CObj(value.Value.EnumerateArray().Select(Function(number) number.GetDouble()).ToArray()),
                           value.Value.GetDouble()))
                Next
            Next
        Next
        Return measure
    End Function

End Module
