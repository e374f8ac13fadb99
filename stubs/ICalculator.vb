' Stands in for the host program's plug-in API: its ICalculator assembly, which can't be had.
Namespace ICalculator

    Public Interface ICalculator
        Function Calculate(ByVal context As CalculationLib.CalculationContext) As CalculationLib.ResultContext
    End Interface

End Namespace
