' Stands in for the host program's plug-in API: its CalculationLib assembly, which can't be had.
' It holds only the members that src/Calculator.vb uses; each collection is created with its owner.
Namespace CalculationLib

    Public Class CalculationContext
        Public ReadOnly Property SourceMeasuredValues As New MeasuredValues
        Public ReadOnly Property ProcessedMeasuredValues As New MeasuredValues
        Public ReadOnly Property FilteredMeasuredValues As New MeasuredValues
    End Class

    Public Class MeasuredValues
        Public ReadOnly Property ReagentValues As New Dictionary(Of String, MeasureContext)
        Public ReadOnly Property Samples As New List(Of MeasureContext)
    End Class

    Public Class MeasureContext
        Public ReadOnly Property Points As New Dictionary(Of String, PointContext)
    End Class

    Public Class PointContext
        Public ReadOnly Property Channels As New Dictionary(Of String, ChannelContext)
    End Class

    Public Class ChannelContext
        ' Ct is stored as a Double, FluorescenceValues as a Double().
        Public ReadOnly Property Values As New Dictionary(Of String, Object)
    End Class

    Public Class ResultContext
        Public ReadOnly Property ReagentResults As New Dictionary(Of String, EndResult)
        Public ReadOnly Property SamplesResults As New List(Of EndResult)
    End Class

    Public Class EndResult
        Public ReadOnly Property TestResults As New Dictionary(Of String, Object)
    End Class

End Namespace
