Imports CalculationLib

''' <summary>
''' ICalculator entry point. The nested classes below carry the data passed from Calculate to
''' ExecuteCalculate and back, separate from the CalculationLib context types.
''' </summary>
Public Class Calculator
    Implements ICalculator.ICalculator

    ''' <summary>
    ''' Copies the raw, processed and filtered measurements into three RunResultsData of identical
    ''' shape, runs ExecuteCalculate on them, and converts the outcome into a ResultContext. The
    ''' ResultContext holds one entry per fixed reagent name and one entry per sample. Only the
    ''' Green and Yellow channels of point Mix1 are read; any other point or channel in the input is
    ''' ignored.
    ''' </summary>
    Public Function Calculate(ByVal context As CalculationContext) As ResultContext Implements ICalculator.ICalculator.Calculate
        'Raw data
        Dim SrcRunResults = New RunResultsData
        ' sample is reused by all three sample loops below.
        Dim sample As MeasureContext
        ' Each level is checked with ContainsKey before it is indexed, so a reagent, point,
        ' channel or value absent from the input is skipped. The matching field then keeps its
        ' default: Ct stays 0 and FluorescenceValues stays Nothing. The same pattern repeats for
        ' every reagent and for all three data sets.
        If context.SourceMeasuredValues.ReagentValues.ContainsKey("pko1") Then
            ' Only the point keyed "Mix1" is looked up, so pko1 data stored under any other point
            ' name never reaches SrcRunResults, even when it carries Green or Yellow values.
            If context.SourceMeasuredValues.ReagentValues("pko1").Points.ContainsKey("Mix1") Then
                ' Green and Yellow sit in sibling branches under the same Mix1 test. A reagent
                ' with just one of the two channels still gets that channel copied, and the other
                ' keeps its defaults.
                If context.SourceMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels.ContainsKey("Green") Then
                    ' Each key on the path is confirmed before the next level is indexed. This
                    ' chain of checks is what lets a missing Ct leave the field at 0 instead of
                    ' failing the lookup part way down.
                    If context.SourceMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' CType converts the stored object to Double. A value that cannot be
                        ' converted throws, and nothing after it in Calculate runs.
                        SrcRunResults.Reagents.pko1.Mix1.Green.Ct = CType(context.SourceMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    ' The curve is tested apart from Ct. A channel may end up with a curve and a
                    ' Ct of 0, or with a Ct and no curve, because nothing here requires the two to
                    ' appear together.
                    If context.SourceMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ' The stored value must already be a Double array. CType to Double() does
                        ' not convert other array or sequence types and throws instead, which ends
                        ' the whole calculation.
                        SrcRunResults.Reagents.pko1.Mix1.Green.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' The Yellow branch does not depend on the Green branch having run, so an input
                ' with Yellow but no Green still fills Mix1.Yellow for pko1.
                If context.SourceMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    ' A Ct entry that is present but holds Nothing converts to 0 through CType.
                    ' Everything downstream then sees it exactly as if the key were absent.
                    If context.SourceMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        ' The target object already exists, built by the ReagentsData, MeasureData
                        ' and PointData constructors, so this assignment needs no New anywhere
                        ' along the field path.
                        SrcRunResults.Reagents.pko1.Mix1.Yellow.Ct = CType(context.SourceMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    ' Casting an array reference with CType does not copy the array. SrcRunResults
                    ' and the input context therefore point to the same Double array, and writing
                    ' an element through either one changes it for both.
                    If context.SourceMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' A stored Nothing casts to a Nothing array, which leaves the field in the
                        ' same state as when the FluorescenceValues key is missing.
                        SrcRunResults.Reagents.pko1.Mix1.Yellow.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
        End If
        ' The pko2 block repeats the pko1 pattern but writes only to Reagents.pko2. Reagent blocks
        ' share no state, so their order among themselves does not change the outcome.
        If context.SourceMeasuredValues.ReagentValues.ContainsKey("pko2") Then
            ' A pko2 entry without Mix1 leaves every field of Reagents.pko2 at its defaults: both
            ' Ct values 0 and both curves Nothing.
            If context.SourceMeasuredValues.ReagentValues("pko2").Points.ContainsKey("Mix1") Then
                If context.SourceMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.SourceMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' Per channel, only Ct and FluorescenceValues are taken from the Values
                        ' collection. Any other key stored there for pko2 is not read.
                        SrcRunResults.Reagents.pko2.Mix1.Green.Ct = CType(context.SourceMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.SourceMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ' The pko2 Green curve is held by reference, so it is the same array
                        ' object the input context holds.
                        SrcRunResults.Reagents.pko2.Mix1.Green.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Yellow for pko2 is reached through a fresh chain of lookups from ReagentValues,
                ' independent of whether the Green lookups above succeeded.
                If context.SourceMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.SourceMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        ' A boxed Integer or Single stored as Ct is widened to Double by CType, so
                        ' the input need not hold Ct as a Double for pko2 to be read.
                        SrcRunResults.Reagents.pko2.Mix1.Yellow.Ct = CType(context.SourceMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.SourceMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        SrcRunResults.Reagents.pko2.Mix1.Yellow.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If

        End If
        ' Adding a reagent name takes a field in ReagentsData and in ReagentsEndResultsData, a
        ' block like this one in each of the three data sets, and an output block near the end.
        ' The string key and the field name are kept in step by hand.
        If context.SourceMeasuredValues.ReagentValues.ContainsKey("oko") Then
            If context.SourceMeasuredValues.ReagentValues("oko").Points.ContainsKey("Mix1") Then
                ' If the oko entry has Mix1 but neither Green nor Yellow, Reagents.oko keeps all
                ' defaults even though its Mix1 key was found.
                If context.SourceMeasuredValues.ReagentValues("oko").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.SourceMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The oko Green Ct lands in SrcRunResults.Reagents.oko.Mix1.Green, a
                        ' ChannelData owned by this RunResultsData alone.
                        SrcRunResults.Reagents.oko.Mix1.Green.Ct = CType(context.SourceMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If
                    If context.SourceMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ' As with the other reagents, the oko Green curve is stored only when the
                        ' stored value is already a Double array.
                        SrcRunResults.Reagents.oko.Mix1.Green.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' oko Yellow is read under the same Mix1 test as oko Green, so both channels come
                ' from one point object of the input.
                If context.SourceMeasuredValues.ReagentValues("oko").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.SourceMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        SrcRunResults.Reagents.oko.Mix1.Yellow.Ct = CType(context.SourceMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If
                    If context.SourceMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' After this line every oko field that the input supplied is filled; the
                        ' ones it did not supply stay at their constructor defaults.
                        SrcRunResults.Reagents.oko.Mix1.Yellow.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If

        End If
        ' k1 is looked up by its exact key string. An input whose reagent key is spelled any other
        ' way leaves Reagents.k1 at its defaults without raising an error.
        If context.SourceMeasuredValues.ReagentValues.ContainsKey("k1") Then
            If context.SourceMeasuredValues.ReagentValues("k1").Points.ContainsKey("Mix1") Then
                If context.SourceMeasuredValues.ReagentValues("k1").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.SourceMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The Ct stored here is the raw value for k1 Green; the processed and
                        ' filtered values for the same channel go to separate objects further
                        ' down.
                        SrcRunResults.Reagents.k1.Mix1.Green.Ct = CType(context.SourceMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.SourceMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ' The k1 Green curve keeps whatever length the input array has; no check
                        ' on its size is made here.
                        SrcRunResults.Reagents.k1.Mix1.Green.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' A k1 entry with Yellow but without Green still fills Mix1.Yellow, since the two
                ' channel tests are siblings.
                If context.SourceMeasuredValues.ReagentValues("k1").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.SourceMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        ' k1 Yellow Ct defaults to 0 when missing, the same value a stored Nothing
                        ' would produce after CType.
                        SrcRunResults.Reagents.k1.Mix1.Yellow.Ct = CType(context.SourceMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.SourceMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        SrcRunResults.Reagents.k1.Mix1.Yellow.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
        End If
        ' k2 follows the identical nesting. Each level's ContainsKey must succeed for the level
        ' below it to be read at all.
        If context.SourceMeasuredValues.ReagentValues.ContainsKey("k2") Then
            If context.SourceMeasuredValues.ReagentValues("k2").Points.ContainsKey("Mix1") Then
                If context.SourceMeasuredValues.ReagentValues("k2").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.SourceMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The raw k2 Green Ct is written into SrcRunResults only; the processed k2
                        ' value for the same channel is read independently later.
                        SrcRunResults.Reagents.k2.Mix1.Green.Ct = CType(context.SourceMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.SourceMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ' The k2 Green curve is shared with the input rather than copied.
                        SrcRunResults.Reagents.k2.Mix1.Green.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' k2 Yellow is examined whether or not k2 Green existed.
                If context.SourceMeasuredValues.ReagentValues("k2").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.SourceMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        SrcRunResults.Reagents.k2.Mix1.Yellow.Ct = CType(context.SourceMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.SourceMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' If the stored k2 Yellow curve is not a Double array, this cast throws
                        ' and Calculate returns no result for any reagent or sample.
                        SrcRunResults.Reagents.k2.Mix1.Yellow.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
        End If

        ' k3 fills Reagents.k3 only; values already read for k1 and k2 are untouched by this
        ' block.
        If context.SourceMeasuredValues.ReagentValues.ContainsKey("k3") Then
            If context.SourceMeasuredValues.ReagentValues("k3").Points.ContainsKey("Mix1") Then
                If context.SourceMeasuredValues.ReagentValues("k3").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.SourceMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' A stored Nothing here leaves k3 Green Ct at 0, indistinguishable from a
                        ' key that is absent.
                        SrcRunResults.Reagents.k3.Mix1.Green.Ct = CType(context.SourceMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.SourceMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ' The k3 Green curve array is the same object the input holds.
                        SrcRunResults.Reagents.k3.Mix1.Green.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' k3 Yellow has its own check, so a missing Yellow channel does not undo the Green
                ' values just read.
                If context.SourceMeasuredValues.ReagentValues("k3").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.SourceMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        SrcRunResults.Reagents.k3.Mix1.Yellow.Ct = CType(context.SourceMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.SourceMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' After this block every raw k3 field is either copied from the input or
                        ' left at its default.
                        SrcRunResults.Reagents.k3.Mix1.Yellow.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If

        End If
        ' b1 uses the same four-level check. A reagent key that is present but carries no Mix1
        ' point is skipped silently.
        If context.SourceMeasuredValues.ReagentValues.ContainsKey("b1") Then
            If context.SourceMeasuredValues.ReagentValues("b1").Points.ContainsKey("Mix1") Then
                If context.SourceMeasuredValues.ReagentValues("b1").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.SourceMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The raw b1 Green Ct ends up in SrcRunResults.Reagents.b1, separate from
                        ' the processed and filtered copies of the same value.
                        SrcRunResults.Reagents.b1.Mix1.Green.Ct = CType(context.SourceMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.SourceMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ' The b1 Green curve is taken by reference from the input.
                        SrcRunResults.Reagents.b1.Mix1.Green.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Yellow for b1 is checked independently of Green.
                If context.SourceMeasuredValues.ReagentValues("b1").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.SourceMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        SrcRunResults.Reagents.b1.Mix1.Yellow.Ct = CType(context.SourceMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.SourceMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' If the stored b1 Yellow curve is Nothing, the field stays Nothing
                        ' exactly as it would with the key missing.
                        SrcRunResults.Reagents.b1.Mix1.Yellow.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
        End If
        ' b2 fills Reagents.b2. As with every reagent here, a missing b2 key leaves that object at
        ' its defaults without affecting other reagents.
        If context.SourceMeasuredValues.ReagentValues.ContainsKey("b2") Then
            If context.SourceMeasuredValues.ReagentValues("b2").Points.ContainsKey("Mix1") Then
                If context.SourceMeasuredValues.ReagentValues("b2").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.SourceMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' A boxed whole-number Ct for b2 is widened to Double by CType, so 25
                        ' becomes 25.0.
                        SrcRunResults.Reagents.b2.Mix1.Green.Ct = CType(context.SourceMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.SourceMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ' The b2 Green curve is shared with the input.
                        SrcRunResults.Reagents.b2.Mix1.Green.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Yellow for b2 has its own branch, reached again through the full lookup chain.
                If context.SourceMeasuredValues.ReagentValues("b2").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.SourceMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        SrcRunResults.Reagents.b2.Mix1.Yellow.Ct = CType(context.SourceMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.SourceMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' A b2 Yellow curve that is not a Double array throws here and stops
                        ' Calculate.
                        SrcRunResults.Reagents.b2.Mix1.Yellow.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
        End If
        ' b3 fills Reagents.b3 with the same rules: absent keys leave defaults, present ones are
        ' cast.
        If context.SourceMeasuredValues.ReagentValues.ContainsKey("b3") Then
            If context.SourceMeasuredValues.ReagentValues("b3").Points.ContainsKey("Mix1") Then
                If context.SourceMeasuredValues.ReagentValues("b3").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.SourceMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The raw b3 Green Ct is written once; no later raw block touches
                        ' Reagents.b3.
                        SrcRunResults.Reagents.b3.Mix1.Green.Ct = CType(context.SourceMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.SourceMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ' The b3 Green curve is kept as the same array object the input holds.
                        SrcRunResults.Reagents.b3.Mix1.Green.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Yellow for b3 is read whether or not the Green channel existed.
                If context.SourceMeasuredValues.ReagentValues("b3").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.SourceMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        SrcRunResults.Reagents.b3.Mix1.Yellow.Ct = CType(context.SourceMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.SourceMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' After this assignment the raw b3 Yellow channel carries the input curve,
                        ' or Nothing when the stored value was Nothing.
                        SrcRunResults.Reagents.b3.Mix1.Yellow.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If

                End If
            End If
        End If

        ' k_minus is the last reagent read from the raw set. After it SrcRunResults.Reagents is
        ' complete and only the raw samples remain.
        If context.SourceMeasuredValues.ReagentValues.ContainsKey("k_minus") Then
            If context.SourceMeasuredValues.ReagentValues("k_minus").Points.ContainsKey("Mix1") Then
                If context.SourceMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.SourceMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The k_minus Green Ct is read with the same CType rule: a stored Nothing
                        ' gives 0, and a non-numeric value throws.
                        SrcRunResults.Reagents.k_minus.Mix1.Green.Ct = CType(context.SourceMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.SourceMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ' The k_minus Green curve is stored by reference.
                        SrcRunResults.Reagents.k_minus.Mix1.Green.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' A k_minus entry with Yellow but without Green still fills Mix1.Yellow.
                If context.SourceMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.SourceMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        SrcRunResults.Reagents.k_minus.Mix1.Yellow.Ct = CType(context.SourceMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If
                    If context.SourceMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' This closes the raw reagent reads; none of the ten reagent objects is
                        ' replaced after the ReagentsData constructor made it.
                        SrcRunResults.Reagents.k_minus.Mix1.Yellow.FluorescenceValues = CType(context.SourceMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If

        End If

        ' ReDim takes an upper bound, not a length, so this makes Count + 1 slots. The loop below
        ' fills indices 0 to Count - 1 and leaves the last slot Nothing. With 3 samples the array
        ' has length 4 and Samples(3) is Nothing. Every later loop over Samples relies on that
        ' trailing empty slot.
        ReDim SrcRunResults.Samples(context.SourceMeasuredValues.Samples.Count)
        Dim I As Integer = 0

        ' The enumeration order of the input's sample collection fixes each sample's index. That
        ' index carries through to FinalRes.Samples and to the order of ret.SamplesResults.
        For Each sample In context.SourceMeasuredValues.Samples
            ' Every slot gets its own MeasureData, even for a sample without Mix1, so
            ' ExecuteCalculate can read Mix1.Green.Ct at any filled index without a null check.
            ' Such a sample keeps both Ct values at 0 and so gets no result.
            SrcRunResults.Samples(I) = New MeasureData
            ' A sample without Mix1 skips every read below but keeps the MeasureData just created,
            ' so its slot reads as two Ct values of 0 and two Nothing curves.
            If sample.Points.ContainsKey("Mix1") Then
                ' These are the same per-channel checks as the reagent blocks, applied to the
                ' sample's own Points collection instead of a ReagentValues entry.
                If sample.Points("Mix1").Channels.ContainsKey("Green") Then
                    If sample.Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The write lands in the slot created earlier in the same pass, so it
                        ' never targets a Nothing element of the array.
                        SrcRunResults.Samples(I).Mix1.Green.Ct = CType(sample.Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If
                    If sample.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ' The raw sample curve is held by reference, as the reagent curves are.
                        SrcRunResults.Samples(I).Mix1.Green.FluorescenceValues = CType(sample.Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If
                ' Yellow is read whether or not Green was present, but a sample result still needs
                ' a nonzero Ct in both channels.
                If sample.Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If sample.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        ' A stored Nothing for a sample's Yellow Ct becomes 0 here, which later
                        ' counts as a missing value.
                        SrcRunResults.Samples(I).Mix1.Yellow.Ct = CType(sample.Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If
                    If sample.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' After this line the sample's Yellow channel holds the input curve, or
                        ' Nothing if the key was absent or its value was Nothing.
                        SrcRunResults.Samples(I).Mix1.Yellow.FluorescenceValues = CType(sample.Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
            ' The increment sits outside the Mix1 check, so a sample without Mix1 still takes up
            ' its slot. Later samples then stay at the index that matches their place in the
            ' enumeration.
            I += 1
        Next

        'Processed data
        Dim ProcessedRunResults = New RunResultsData
        ' Same extraction as the raw block, reading ProcessedMeasuredValues into a separate
        ' RunResultsData. ExecuteCalculate takes the sample results from this set.
        If context.ProcessedMeasuredValues.ReagentValues.ContainsKey("pko1") Then
            ' Processed reagent values fill ProcessedRunResults.Reagents with the same layout as
            ' the raw set, so any field path that is valid in one set is valid in the other.
            If context.ProcessedMeasuredValues.ReagentValues("pko1").Points.ContainsKey("Mix1") Then
                If context.ProcessedMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.ProcessedMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The processed pko1 Green Ct is read from ProcessedMeasuredValues and is
                        ' independent of the raw value stored earlier for the same channel.
                        ProcessedRunResults.Reagents.pko1.Mix1.Green.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ' The processed pko1 Green curve is shared by reference with the processed
                        ' input.
                        ProcessedRunResults.Reagents.pko1.Mix1.Green.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Yellow for processed pko1 is checked apart from Green, as in the raw block.
                If context.ProcessedMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.ProcessedMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        ProcessedRunResults.Reagents.pko1.Mix1.Yellow.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' A stored Nothing leaves the processed pko1 Yellow curve at Nothing.
                        ProcessedRunResults.Reagents.pko1.Mix1.Yellow.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
        End If
        ' Processed pko2 writes only to ProcessedRunResults.Reagents.pko2, leaving the raw pko2
        ' object unchanged.
        If context.ProcessedMeasuredValues.ReagentValues.ContainsKey("pko2") Then
            If context.ProcessedMeasuredValues.ReagentValues("pko2").Points.ContainsKey("Mix1") Then
                If context.ProcessedMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.ProcessedMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' A boxed numeric Ct of any common type is widened to Double here.
                        ProcessedRunResults.Reagents.pko2.Mix1.Green.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ProcessedRunResults.Reagents.pko2.Mix1.Green.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' A processed pko2 entry without Yellow leaves Mix1.Yellow at 0 and Nothing.
                If context.ProcessedMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.ProcessedMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        ProcessedRunResults.Reagents.pko2.Mix1.Yellow.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' The processed pko2 Yellow curve is held by reference.
                        ProcessedRunResults.Reagents.pko2.Mix1.Yellow.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If


        End If
        ' Processed oko follows the same nesting; an absent oko key leaves every processed oko
        ' field at its default.
        If context.ProcessedMeasuredValues.ReagentValues.ContainsKey("oko") Then
            If context.ProcessedMeasuredValues.ReagentValues("oko").Points.ContainsKey("Mix1") Then
                If context.ProcessedMeasuredValues.ReagentValues("oko").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.ProcessedMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The processed oko Green Ct is cast with CType; a non-numeric stored
                        ' value throws and ends Calculate.
                        ProcessedRunResults.Reagents.oko.Mix1.Green.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If
                    If context.ProcessedMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ProcessedRunResults.Reagents.oko.Mix1.Green.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Processed oko Yellow is reached through its own ContainsKey chain.
                If context.ProcessedMeasuredValues.ReagentValues("oko").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.ProcessedMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        ProcessedRunResults.Reagents.oko.Mix1.Yellow.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If
                    If context.ProcessedMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' The processed oko Yellow curve is shared with the input.
                        ProcessedRunResults.Reagents.oko.Mix1.Yellow.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If


        End If
        ' Processed k1 is matched by its exact key string, as in the raw block.
        If context.ProcessedMeasuredValues.ReagentValues.ContainsKey("k1") Then
            If context.ProcessedMeasuredValues.ReagentValues("k1").Points.ContainsKey("Mix1") Then
                If context.ProcessedMeasuredValues.ReagentValues("k1").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.ProcessedMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' A stored Nothing for processed k1 Green Ct gives 0.
                        ProcessedRunResults.Reagents.k1.Mix1.Green.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ProcessedRunResults.Reagents.k1.Mix1.Green.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Yellow for processed k1 does not depend on Green having been found.
                If context.ProcessedMeasuredValues.ReagentValues("k1").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.ProcessedMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        ProcessedRunResults.Reagents.k1.Mix1.Yellow.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' The processed k1 Yellow curve is the same array object the input holds.
                        ProcessedRunResults.Reagents.k1.Mix1.Yellow.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
        End If
        ' Processed k2 fills ProcessedRunResults.Reagents.k2 only.
        If context.ProcessedMeasuredValues.ReagentValues.ContainsKey("k2") Then
            If context.ProcessedMeasuredValues.ReagentValues("k2").Points.ContainsKey("Mix1") Then
                If context.ProcessedMeasuredValues.ReagentValues("k2").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.ProcessedMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The processed k2 Green Ct is independent of the raw and filtered k2
                        ' values.
                        ProcessedRunResults.Reagents.k2.Mix1.Green.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ProcessedRunResults.Reagents.k2.Mix1.Green.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Processed k2 Yellow is checked in its own branch.
                If context.ProcessedMeasuredValues.ReagentValues("k2").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.ProcessedMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        ProcessedRunResults.Reagents.k2.Mix1.Yellow.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' A processed k2 Yellow curve that is not a Double array throws here.
                        ProcessedRunResults.Reagents.k2.Mix1.Yellow.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
        End If

        ' Processed k3 uses the same four key checks before any value is read.
        If context.ProcessedMeasuredValues.ReagentValues.ContainsKey("k3") Then
            If context.ProcessedMeasuredValues.ReagentValues("k3").Points.ContainsKey("Mix1") Then
                If context.ProcessedMeasuredValues.ReagentValues("k3").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.ProcessedMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' Processed k3 Green Ct defaults to 0 when missing or Nothing.
                        ProcessedRunResults.Reagents.k3.Mix1.Green.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ProcessedRunResults.Reagents.k3.Mix1.Green.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Yellow for processed k3 is read regardless of the Green result.
                If context.ProcessedMeasuredValues.ReagentValues("k3").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.ProcessedMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        ProcessedRunResults.Reagents.k3.Mix1.Yellow.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' The processed k3 Yellow curve is held by reference.
                        ProcessedRunResults.Reagents.k3.Mix1.Yellow.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If

        End If
        ' Processed b1 writes only into ProcessedRunResults.Reagents.b1.
        If context.ProcessedMeasuredValues.ReagentValues.ContainsKey("b1") Then
            If context.ProcessedMeasuredValues.ReagentValues("b1").Points.ContainsKey("Mix1") Then
                If context.ProcessedMeasuredValues.ReagentValues("b1").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.ProcessedMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The processed b1 Green Ct is cast from the stored object; a boxed
                        ' Integer becomes a Double.
                        ProcessedRunResults.Reagents.b1.Mix1.Green.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ProcessedRunResults.Reagents.b1.Mix1.Green.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Processed b1 Yellow has its own check under Mix1.
                If context.ProcessedMeasuredValues.ReagentValues("b1").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.ProcessedMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        ProcessedRunResults.Reagents.b1.Mix1.Yellow.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' The processed b1 Yellow curve is shared with the input.
                        ProcessedRunResults.Reagents.b1.Mix1.Yellow.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
        End If
        ' Processed b2 follows the identical pattern; a missing b2 key leaves its processed object
        ' at its defaults.
        If context.ProcessedMeasuredValues.ReagentValues.ContainsKey("b2") Then
            If context.ProcessedMeasuredValues.ReagentValues("b2").Points.ContainsKey("Mix1") Then
                If context.ProcessedMeasuredValues.ReagentValues("b2").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.ProcessedMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' A stored Nothing here gives a processed b2 Green Ct of 0.
                        ProcessedRunResults.Reagents.b2.Mix1.Green.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ProcessedRunResults.Reagents.b2.Mix1.Green.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Processed b2 Yellow is checked independently.
                If context.ProcessedMeasuredValues.ReagentValues("b2").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.ProcessedMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        ProcessedRunResults.Reagents.b2.Mix1.Yellow.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' The processed b2 Yellow curve is stored by reference.
                        ProcessedRunResults.Reagents.b2.Mix1.Yellow.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
        End If
        ' Processed b3 fills ProcessedRunResults.Reagents.b3.
        If context.ProcessedMeasuredValues.ReagentValues.ContainsKey("b3") Then
            If context.ProcessedMeasuredValues.ReagentValues("b3").Points.ContainsKey("Mix1") Then
                If context.ProcessedMeasuredValues.ReagentValues("b3").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.ProcessedMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The processed b3 Green Ct is independent of the raw b3 value read
                        ' earlier.
                        ProcessedRunResults.Reagents.b3.Mix1.Green.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ProcessedRunResults.Reagents.b3.Mix1.Green.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Processed b3 Yellow has its own branch under the Mix1 test.
                If context.ProcessedMeasuredValues.ReagentValues("b3").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.ProcessedMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        ProcessedRunResults.Reagents.b3.Mix1.Yellow.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' A stored Nothing leaves the processed b3 Yellow curve at Nothing.
                        ProcessedRunResults.Reagents.b3.Mix1.Yellow.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
        End If

        ' Processed k_minus is the last processed reagent; after it ProcessedRunResults.Reagents
        ' is complete.
        If context.ProcessedMeasuredValues.ReagentValues.ContainsKey("k_minus") Then
            If context.ProcessedMeasuredValues.ReagentValues("k_minus").Points.ContainsKey("Mix1") Then
                If context.ProcessedMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.ProcessedMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' Processed k_minus Green Ct follows the same CType rule as every other
                        ' Ct.
                        ProcessedRunResults.Reagents.k_minus.Mix1.Green.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.ProcessedMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ProcessedRunResults.Reagents.k_minus.Mix1.Green.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Processed k_minus Yellow is read whether or not Green was present.
                If context.ProcessedMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.ProcessedMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        ProcessedRunResults.Reagents.k_minus.Mix1.Yellow.Ct = CType(context.ProcessedMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If
                    If context.ProcessedMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' The processed k_minus Yellow curve is shared with the input.
                        ProcessedRunResults.Reagents.k_minus.Mix1.Yellow.FluorescenceValues = CType(context.ProcessedMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If

        End If

        ' Same sizing as the raw array: Count + 1 slots, with the last one left Nothing.
        ' ExecuteCalculate sizes its own result from this array's length.
        ReDim ProcessedRunResults.Samples(context.ProcessedMeasuredValues.Samples.Count)
        I = 0

        ' Processed samples are enumerated in their own collection order, and ExecuteCalculate
        ' pairs each result with these indices, not with the raw or filtered ones.
        For Each sample In context.ProcessedMeasuredValues.Samples
            ' Creating the slot before the checks makes every index from 0 to Count - 1
            ' non-Nothing, which ExecuteCalculate needs when it reads Mix1.Green.Ct at each of
            ' them.
            ProcessedRunResults.Samples(I) = New MeasureData
            ' Example: of three processed samples where the second lacks Mix1, indices 0 and 2 get
            ' their Ct values, index 1 keeps zeros, and its Res ends at 0.
            If sample.Points.ContainsKey("Mix1") Then
                If sample.Points("Mix1").Channels.ContainsKey("Green") Then
                    If sample.Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The Green Ct written here is one of the two addends of this sample's Res
                        ' in ExecuteCalculate.
                        ProcessedRunResults.Samples(I).Mix1.Green.Ct = CType(sample.Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If
                    If sample.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        ' The processed sample curve is held by reference, like every other curve.
                        ProcessedRunResults.Samples(I).Mix1.Green.FluorescenceValues = CType(sample.Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If
                ' Example: a sample with a Green Ct of 24.5 and no Yellow channel ends with a
                ' Yellow Ct of 0, so ExecuteCalculate gives it a Res of 0, not 24.5.
                If sample.Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If sample.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        ' The Yellow Ct written here is the second addend of the sample's Res.
                        ProcessedRunResults.Samples(I).Mix1.Yellow.Ct = CType(sample.Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If
                    If sample.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ProcessedRunResults.Samples(I).Mix1.Yellow.FluorescenceValues = CType(sample.Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
            I += 1
        Next
        'Filtered data
        Dim FilteredRunResults = New RunResultsData
        ' Same extraction again, reading FilteredMeasuredValues into a third, independent
        ' RunResultsData.
        If context.FilteredMeasuredValues.ReagentValues.ContainsKey("pko1") Then
            ' Filtered values go to FilteredRunResults, a third object sharing no MeasureData with
            ' the other two, so writing into one set never changes another's fields.
            If context.FilteredMeasuredValues.ReagentValues("pko1").Points.ContainsKey("Mix1") Then
                If context.FilteredMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.FilteredMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The filtered pko1 Green Ct is independent of its raw and processed
                        ' counterparts.
                        FilteredRunResults.Reagents.pko1.Mix1.Green.Ct = CType(context.FilteredMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.pko1.Mix1.Green.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Filtered pko1 Yellow is checked apart from Green.
                If context.FilteredMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.FilteredMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        FilteredRunResults.Reagents.pko1.Mix1.Yellow.Ct = CType(context.FilteredMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        ' The filtered pko1 Yellow curve is held by reference.
                        FilteredRunResults.Reagents.pko1.Mix1.Yellow.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("pko1").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
        End If
        ' Filtered pko2 writes only into FilteredRunResults.Reagents.pko2.
        If context.FilteredMeasuredValues.ReagentValues.ContainsKey("pko2") Then
            If context.FilteredMeasuredValues.ReagentValues("pko2").Points.ContainsKey("Mix1") Then
                If context.FilteredMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.FilteredMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' A stored Nothing gives a filtered pko2 Green Ct of 0.
                        FilteredRunResults.Reagents.pko2.Mix1.Green.Ct = CType(context.FilteredMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.pko2.Mix1.Green.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Filtered pko2 Yellow has its own branch.
                If context.FilteredMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.FilteredMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        FilteredRunResults.Reagents.pko2.Mix1.Yellow.Ct = CType(context.FilteredMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.pko2.Mix1.Yellow.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("pko2").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If


        End If
        ' Filtered oko follows the same four key checks.
        If context.FilteredMeasuredValues.ReagentValues.ContainsKey("oko") Then
            If context.FilteredMeasuredValues.ReagentValues("oko").Points.ContainsKey("Mix1") Then
                If context.FilteredMeasuredValues.ReagentValues("oko").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.FilteredMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The filtered oko Green Ct is cast from the stored object; a non-numeric
                        ' value throws.
                        FilteredRunResults.Reagents.oko.Mix1.Green.Ct = CType(context.FilteredMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If
                    If context.FilteredMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.oko.Mix1.Green.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Filtered oko Yellow is reached through its own lookup chain.
                If context.FilteredMeasuredValues.ReagentValues("oko").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.FilteredMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        FilteredRunResults.Reagents.oko.Mix1.Yellow.Ct = CType(context.FilteredMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If
                    If context.FilteredMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.oko.Mix1.Yellow.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("oko").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If


        End If
        ' Filtered k1 is matched by exact key.
        If context.FilteredMeasuredValues.ReagentValues.ContainsKey("k1") Then
            If context.FilteredMeasuredValues.ReagentValues("k1").Points.ContainsKey("Mix1") Then
                If context.FilteredMeasuredValues.ReagentValues("k1").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.FilteredMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' Filtered k1 Green Ct defaults to 0 when absent or Nothing.
                        FilteredRunResults.Reagents.k1.Mix1.Green.Ct = CType(context.FilteredMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.k1.Mix1.Green.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Filtered k1 Yellow does not depend on Green.
                If context.FilteredMeasuredValues.ReagentValues("k1").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.FilteredMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        FilteredRunResults.Reagents.k1.Mix1.Yellow.Ct = CType(context.FilteredMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.k1.Mix1.Yellow.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("k1").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
        End If
        ' Filtered k2 fills FilteredRunResults.Reagents.k2 only.
        If context.FilteredMeasuredValues.ReagentValues.ContainsKey("k2") Then
            If context.FilteredMeasuredValues.ReagentValues("k2").Points.ContainsKey("Mix1") Then
                If context.FilteredMeasuredValues.ReagentValues("k2").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.FilteredMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' A boxed numeric Ct for filtered k2 is widened to Double.
                        FilteredRunResults.Reagents.k2.Mix1.Green.Ct = CType(context.FilteredMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.k2.Mix1.Green.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Filtered k2 Yellow is checked independently.
                If context.FilteredMeasuredValues.ReagentValues("k2").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.FilteredMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        FilteredRunResults.Reagents.k2.Mix1.Yellow.Ct = CType(context.FilteredMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.k2.Mix1.Yellow.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("k2").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
        End If

        ' Filtered k3 uses the same nesting.
        If context.FilteredMeasuredValues.ReagentValues.ContainsKey("k3") Then
            If context.FilteredMeasuredValues.ReagentValues("k3").Points.ContainsKey("Mix1") Then
                If context.FilteredMeasuredValues.ReagentValues("k3").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.FilteredMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The filtered k3 Green Ct is independent of the other two sets.
                        FilteredRunResults.Reagents.k3.Mix1.Green.Ct = CType(context.FilteredMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.k3.Mix1.Green.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Filtered k3 Yellow has its own check under Mix1.
                If context.FilteredMeasuredValues.ReagentValues("k3").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.FilteredMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        FilteredRunResults.Reagents.k3.Mix1.Yellow.Ct = CType(context.FilteredMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.k3.Mix1.Yellow.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("k3").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If

        End If
        ' Filtered b1 writes only into FilteredRunResults.Reagents.b1.
        If context.FilteredMeasuredValues.ReagentValues.ContainsKey("b1") Then
            If context.FilteredMeasuredValues.ReagentValues("b1").Points.ContainsKey("Mix1") Then
                If context.FilteredMeasuredValues.ReagentValues("b1").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.FilteredMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' A stored Nothing gives a filtered b1 Green Ct of 0.
                        FilteredRunResults.Reagents.b1.Mix1.Green.Ct = CType(context.FilteredMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.b1.Mix1.Green.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Filtered b1 Yellow is read whether or not Green was found.
                If context.FilteredMeasuredValues.ReagentValues("b1").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.FilteredMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        FilteredRunResults.Reagents.b1.Mix1.Yellow.Ct = CType(context.FilteredMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.b1.Mix1.Yellow.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("b1").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
        End If
        ' Filtered b2 follows the same pattern.
        If context.FilteredMeasuredValues.ReagentValues.ContainsKey("b2") Then
            If context.FilteredMeasuredValues.ReagentValues("b2").Points.ContainsKey("Mix1") Then
                If context.FilteredMeasuredValues.ReagentValues("b2").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.FilteredMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The filtered b2 Green Ct is cast with CType.
                        FilteredRunResults.Reagents.b2.Mix1.Green.Ct = CType(context.FilteredMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.b2.Mix1.Green.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Filtered b2 Yellow has its own branch.
                If context.FilteredMeasuredValues.ReagentValues("b2").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.FilteredMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        FilteredRunResults.Reagents.b2.Mix1.Yellow.Ct = CType(context.FilteredMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.b2.Mix1.Yellow.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("b2").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
        End If
        ' Filtered b3 fills FilteredRunResults.Reagents.b3.
        If context.FilteredMeasuredValues.ReagentValues.ContainsKey("b3") Then
            If context.FilteredMeasuredValues.ReagentValues("b3").Points.ContainsKey("Mix1") Then
                If context.FilteredMeasuredValues.ReagentValues("b3").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.FilteredMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' Filtered b3 Green Ct defaults to 0 when missing.
                        FilteredRunResults.Reagents.b3.Mix1.Green.Ct = CType(context.FilteredMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.b3.Mix1.Green.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Filtered b3 Yellow is checked independently.
                If context.FilteredMeasuredValues.ReagentValues("b3").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.FilteredMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        FilteredRunResults.Reagents.b3.Mix1.Yellow.Ct = CType(context.FilteredMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.b3.Mix1.Yellow.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("b3").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If

                End If
            End If
        End If

        ' Filtered k_minus is the last reagent read in Calculate; after it all three Reagents
        ' objects are complete.
        If context.FilteredMeasuredValues.ReagentValues.ContainsKey("k_minus") Then
            If context.FilteredMeasuredValues.ReagentValues("k_minus").Points.ContainsKey("Mix1") Then
                If context.FilteredMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels.ContainsKey("Green") Then
                    If context.FilteredMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' Filtered k_minus Green Ct follows the same CType rule.
                        FilteredRunResults.Reagents.k_minus.Mix1.Green.Ct = CType(context.FilteredMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If

                    If context.FilteredMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.k_minus.Mix1.Green.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If

                ' Filtered k_minus Yellow is read regardless of Green.
                If context.FilteredMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If context.FilteredMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        FilteredRunResults.Reagents.k_minus.Mix1.Yellow.Ct = CType(context.FilteredMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If
                    If context.FilteredMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Reagents.k_minus.Mix1.Yellow.FluorescenceValues = CType(context.FilteredMeasuredValues.ReagentValues("k_minus").Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If

        End If

        ' Same sizing again: Count + 1 slots, with the last one left Nothing.
        ReDim FilteredRunResults.Samples(context.FilteredMeasuredValues.Samples.Count)
        I = 0

        ' Filtered samples are enumerated in their own order, separate from the processed order.
        For Each sample In context.FilteredMeasuredValues.Samples
            ' As in the other loops, the slot exists before any check, so every filled index holds
            ' a MeasureData.
            FilteredRunResults.Samples(I) = New MeasureData
            ' A filtered sample without Mix1 keeps zeros and Nothing curves.
            If sample.Points.ContainsKey("Mix1") Then
                If sample.Points("Mix1").Channels.ContainsKey("Green") Then
                    If sample.Points("Mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' The filtered Green Ct goes into the slot for this enumeration index.
                        FilteredRunResults.Samples(I).Mix1.Green.Ct = CType(sample.Points("Mix1").Channels("Green").Values("Ct"), Double)
                    End If
                    If sample.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Samples(I).Mix1.Green.FluorescenceValues = CType(sample.Points("Mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                End If
                ' Filtered Yellow is read whether or not Green was present.
                If sample.Points("Mix1").Channels.ContainsKey("Yellow") Then
                    If sample.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        ' A stored Nothing gives a filtered Yellow Ct of 0.
                        FilteredRunResults.Samples(I).Mix1.Yellow.Ct = CType(sample.Points("Mix1").Channels("Yellow").Values("Ct"), Double)
                    End If
                    If sample.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        FilteredRunResults.Samples(I).Mix1.Yellow.FluorescenceValues = CType(sample.Points("Mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                End If
            End If
            I += 1
        Next

        ' The three sets are passed separately, and their sample arrays may differ in length. The
        ' number of sample results follows the processed set.
        Dim FinalRes As EndResultsData = ExecuteCalculate(SrcRunResults, ProcessedRunResults, FilteredRunResults)

        'Copy source object to destination
        Dim ret = New ResultContext
        ' sampleResult is declared once and rebound to a new EndResult on each pass of the sample
        ' loop.
        Dim sampleResult As EndResult
        ' The first EndResult is created here for pko1; each later reagent gets its own through
        ' the reassignments below.
        Dim reagentResult = New EndResult

        ' Reagent results go out in this fixed order, one key per reagent name, each reporting
        ' FinalRes.Reagents.<name>.Res. An entry that was never assigned reports the EndResultData
        ' default of 0.
        ret.ReagentResults.Add("pko1", reagentResult)

        ' This covers an EndResult whose TestResults already holds Res: the existing entry is
        ' overwritten rather than added a second time.
        If reagentResult.TestResults.ContainsKey("Res") Then
            ' Which branch runs depends only on whether the EndResult's TestResults already holds
            ' a Res key; both branches store the same value.
            reagentResult.TestResults("Res") = FinalRes.Reagents.pko1.Res
        Else
            ' Add stores Res under the key "Res", the same key every reagent and sample result
            ' uses.
            reagentResult.TestResults.Add("Res", FinalRes.Reagents.pko1.Res)
        End If

        ' A fresh EndResult per reagent, so no two reagent keys share one TestResults collection.
        reagentResult = New EndResult

        ' pko2 is the second reagent name written to ReagentResults.
        ret.ReagentResults.Add("pko2", reagentResult)

        If reagentResult.TestResults.ContainsKey("Res") Then
            ' Overwrites an existing Res for pko2 rather than adding a duplicate key.
            reagentResult.TestResults("Res") = FinalRes.Reagents.pko2.Res
        Else
            ' Stores the pko2 Res when no Res key exists yet.
            reagentResult.TestResults.Add("Res", FinalRes.Reagents.pko2.Res)
        End If

        ' A new object for oko, so the pko2 entry keeps its own TestResults.
        reagentResult = New EndResult

        ' oko is the third reagent name written.
        ret.ReagentResults.Add("oko", reagentResult)

        If reagentResult.TestResults.ContainsKey("Res") Then
            reagentResult.TestResults("Res") = FinalRes.Reagents.oko.Res
        Else
            ' Stores the oko Res from FinalRes.Reagents.oko.
            reagentResult.TestResults.Add("Res", FinalRes.Reagents.oko.Res)
        End If

        ' A new object for k1.
        reagentResult = New EndResult

        ' k1 is added under its own key.
        ret.ReagentResults.Add("k1", reagentResult)

        If reagentResult.TestResults.ContainsKey("Res") Then
            reagentResult.TestResults("Res") = FinalRes.Reagents.k1.Res
        Else
            ' Stores the k1 Res.
            reagentResult.TestResults.Add("Res", FinalRes.Reagents.k1.Res)
        End If

        ' A new object for k2.
        reagentResult = New EndResult

        ' k2 is added under its own key.
        ret.ReagentResults.Add("k2", reagentResult)

        If reagentResult.TestResults.ContainsKey("Res") Then
            reagentResult.TestResults("Res") = FinalRes.Reagents.k2.Res
        Else
            ' Stores the k2 Res.
            reagentResult.TestResults.Add("Res", FinalRes.Reagents.k2.Res)
        End If

        ' A new object for k3.
        reagentResult = New EndResult

        ' k3 is added under its own key.
        ret.ReagentResults.Add("k3", reagentResult)

        If reagentResult.TestResults.ContainsKey("Res") Then
            reagentResult.TestResults("Res") = FinalRes.Reagents.k3.Res
        Else
            ' Stores the k3 Res.
            reagentResult.TestResults.Add("Res", FinalRes.Reagents.k3.Res)
        End If

        ' A new object for b1.
        reagentResult = New EndResult

        ' b1 is added under its own key.
        ret.ReagentResults.Add("b1", reagentResult)

        If reagentResult.TestResults.ContainsKey("Res") Then
            reagentResult.TestResults("Res") = FinalRes.Reagents.b1.Res
        Else
            ' Stores the b1 Res.
            reagentResult.TestResults.Add("Res", FinalRes.Reagents.b1.Res)
        End If

        ' A new object for b2.
        reagentResult = New EndResult

        ' b2 is added under its own key.
        ret.ReagentResults.Add("b2", reagentResult)

        If reagentResult.TestResults.ContainsKey("Res") Then
            reagentResult.TestResults("Res") = FinalRes.Reagents.b2.Res
        Else
            ' Stores the b2 Res.
            reagentResult.TestResults.Add("Res", FinalRes.Reagents.b2.Res)
        End If

        ' A new object for b3.
        reagentResult = New EndResult

        ' b3 is added under its own key.
        ret.ReagentResults.Add("b3", reagentResult)

        If reagentResult.TestResults.ContainsKey("Res") Then
            reagentResult.TestResults("Res") = FinalRes.Reagents.b3.Res
        Else
            ' Stores the b3 Res.
            reagentResult.TestResults.Add("Res", FinalRes.Reagents.b3.Res)
        End If

        ' A new object for k_minus, the last reagent reported.
        reagentResult = New EndResult

        ' k_minus is added under its own key.
        ret.ReagentResults.Add("k_minus", reagentResult)

        If reagentResult.TestResults.ContainsKey("Res") Then
            reagentResult.TestResults("Res") = FinalRes.Reagents.k_minus.Res
        Else
            ' Stores the k_minus Res; after this ReagentResults holds all ten names.
            reagentResult.TestResults.Add("Res", FinalRes.Reagents.k_minus.Res)
        End If

        ' Length - 2 skips the unfilled last slot of FinalRes.Samples, so exactly one EndResult is
        ' added per processed sample. Results keep the order in which the processed samples were
        ' enumerated. With 3 samples this adds results for indices 0, 1 and 2; with none it adds
        ' nothing.
        For cnt As Integer = 0 To FinalRes.Samples.Length - 2
            ' A fresh EndResult per sample, so no two samples share one TestResults collection.
            sampleResult = New EndResult
            ' The result is appended before its Res is set, and its position in SamplesResults
            ' equals cnt.
            ret.SamplesResults.Add(sampleResult)

            If sampleResult.TestResults.ContainsKey("Res") Then
                ' Overwrites an existing Res for this sample.
                sampleResult.TestResults("Res") = FinalRes.Samples(cnt).Res
            Else
                ' Stores the sample's Res, which is 0 if either processed Ct was 0.
                sampleResult.TestResults.Add("Res", FinalRes.Samples(cnt).Res)
            End If
        Next

        ' ret holds ten reagent entries and one entry per processed sample.
        Return ret
    End Function

    ''' <summary>
    ''' Builds the end results from the three data sets. Each sample's Res is computed from
    ''' ProcessedRunResults alone, as the sum of its Green and Yellow Ct. Precondition: every
    ''' Samples array was sized by Calculate, with a trailing Nothing slot.
    ''' </summary>
    Public Function ExecuteCalculate(ByVal SrcRunResults As Calculator.RunResultsData, ByVal ProcessedRunResults As Calculator.RunResultsData, ByVal FilteredRunResults As Calculator.RunResultsData) As Calculator.EndResultsData
#If DEBUG Then
        ' The #If DEBUG block is compiled only when the DEBUG constant is defined, so release
        ' builds carry no Debugger.Launch call. In debug builds each ExecuteCalculate call asks
        ' for a debugger to be attached before any work is done.
        Debugger.Launch()
#End If

        ' Calculator.EndResultsData is the same nested type as the unqualified EndResultsData used
        ' on the next line.
        Dim ret As Calculator.EndResultsData

        ' The constructor allocates all ten reagent entries, while Samples stays Nothing until the
        ' ReDim below.
        ret = New EndResultsData

        ' Using Length - 1 as the upper bound makes the result array the same length as the
        ' processed sample array, trailing empty slot included. With 3 samples both arrays have
        ' length 4.
        ReDim ret.Samples(ProcessedRunResults.Samples.Length - 1)

        ' The loop stops at Length - 2, so the trailing Nothing slot of
        ' ProcessedRunResults.Samples is never dereferenced. ret.Samples keeps a matching Nothing
        ' at its last index. With zero samples both arrays have length 1, the bound is -1 and the
        ' loop does not run.
        For I As Integer = 0 To ProcessedRunResults.Samples.Length - 2
            ' Each filled index gets a fresh EndResultData, so Res starts at 0 for samples that
            ' fail the check below.
            ret.Samples(I) = New EndResultData
            ' A Ct of 0 is the field's default and stands for a value that was never read. A
            ' sample therefore gets a result only when both channels have a nonzero Ct; otherwise
            ' Res keeps its default of 0. A measured Ct of exactly 0 is treated the same as a
            ' missing one.
            If ProcessedRunResults.Samples(I).Mix1.Green.Ct <> 0 And ProcessedRunResults.Samples(I).Mix1.Yellow.Ct <> 0 Then
                ' Example: a Green Ct of 24.5 and a Yellow Ct of 26.1 give a Res of 50.6.
                ret.Samples(I).Res = ProcessedRunResults.Samples(I).Mix1.Green.Ct + ProcessedRunResults.Samples(I).Mix1.Yellow.Ct
            End If

        Next


        ' ret.Samples holds one EndResultData per processed sample plus a trailing Nothing, the
        ' shape Calculate's output loop expects when it stops at Length - 2.
        Return ret

    End Function
    ''' <summary>
    ''' Ct is 0 when no Ct was read. FluorescenceValues stays Nothing when the input carried no
    ''' curve.
    ''' </summary>
    Public Class ChannelData
        ''' <summary>
        ''' Assigning Nothing to a Double gives 0.0, not a null. ExecuteCalculate treats a Ct of 0
        ''' as a value that was not read.
        ''' </summary>
        Public Ct As Double = Nothing
        ''' <summary>
        ''' Holds the input's array by reference; Nothing when the key was absent or its stored
        ''' value was Nothing.
        ''' </summary>
        Public FluorescenceValues As Double()
    End Class

    ''' <summary>
    ''' Both channels are allocated in the constructor, so the readers in Calculate can assign
    ''' Green.Ct or Yellow.Ct without creating them first.
    ''' </summary>
    Public Class PointData
        ''' <summary>
        ''' Green and Yellow are filled independently by Calculate.
        ''' </summary>
        Public Green As ChannelData
        ''' <summary>
        ''' Yellow's Ct is the second addend of a sample Res.
        ''' </summary>
        Public Yellow As ChannelData

        ''' <summary>
        ''' Runs for every PointData, so both channels exist before any field is set.
        ''' </summary>
        Public Sub New()
            ' Both channels get separate ChannelData objects, so a write to one never changes the
            ' other.
            Green = New ChannelData
            Yellow = New ChannelData
        End Sub

    End Class

    ''' <summary>
    ''' Mix1 is always allocated, so a MeasureData made for a sample without Mix1 still has readable
    ''' Ct values of 0.
    ''' </summary>
    Public Class MeasureData
        ''' <summary>
        ''' Mix1 is the one point this type holds, matching the single "Mix1" key Calculate reads.
        ''' </summary>
        Public Mix1 As PointData

        Public Sub New()
            ' Allocating Mix1 here lets every field path be assigned without checks.
            Mix1 = New PointData
        End Sub

    End Class

    ''' <summary>
    ''' One field per reagent name read by Calculate, spelled the same as the input keys. All ten
    ''' are created up front, so every field path exists even when the input lacks that reagent.
    ''' </summary>
    Public Class ReagentsData
        ''' <summary>
        ''' Each field gets its own MeasureData in the constructor, so no two reagents share an
        ''' object and a write to one reagent's Ct never shows up under another.
        ''' </summary>
        Public pko1 As MeasureData
        Public pko2 As MeasureData
        Public oko As MeasureData
        Public k1 As MeasureData
        Public k2 As MeasureData
        Public k3 As MeasureData
        Public b1 As MeasureData
        Public b2 As MeasureData
        Public b3 As MeasureData
        ''' <summary>
        ''' k_minus matches the input key "k_minus" exactly.
        ''' </summary>
        Public k_minus As MeasureData

        ''' <summary>
        ''' All ten fields are set here; Calculate relies on none being Nothing.
        ''' </summary>
        Public Sub New()
            pko1 = New MeasureData
            pko2 = New MeasureData
            oko = New MeasureData
            k1 = New MeasureData
            k2 = New MeasureData
            k3 = New MeasureData
            b1 = New MeasureData
            b2 = New MeasureData
            b3 = New MeasureData
            k_minus = New MeasureData
        End Sub


    End Class

    ''' <summary>
    ''' Samples is Nothing until Calculate ReDims it; Reagents is always allocated.
    ''' </summary>
    Public Class RunResultsData
        ''' <summary>
        ''' Calculate sizes Samples to Count + 1, so code that iterates it must stop before the last
        ''' index, which holds Nothing.
        ''' </summary>
        Public Samples As MeasureData()
        ''' <summary>
        ''' Reagents is set in the constructor and is not replaced by Calculate.
        ''' </summary>
        Public Reagents As ReagentsData

        Public Sub New()
            ' Each RunResultsData gets its own ReagentsData, so the three sets share no reagent
            ' objects.
            Reagents = New ReagentsData
        End Sub


    End Class


    ''' <summary>
    ''' Mirrors ReagentsData with one EndResultData per reagent. All are allocated, so Calculate can
    ''' read each Res without a null check.
    ''' </summary>
    Public Class ReagentsEndResultsData
        ''' <summary>
        ''' The field names mirror ReagentsData, so each reagent's result sits under the same name
        ''' as its input key.
        ''' </summary>
        Public pko1 As EndResultData
        Public pko2 As EndResultData
        Public oko As EndResultData
        Public k1 As EndResultData
        Public k2 As EndResultData
        Public k3 As EndResultData
        Public b1 As EndResultData
        Public b2 As EndResultData
        Public b3 As EndResultData
        ''' <summary>
        ''' k_minus is the last reagent field, matching the last output block in Calculate.
        ''' </summary>
        Public k_minus As EndResultData

        ''' <summary>
        ''' Every field is allocated here, so each Res reads 0 until it is assigned.
        ''' </summary>
        Public Sub New()
            pko1 = New EndResultData
            pko2 = New EndResultData
            oko = New EndResultData
            k1 = New EndResultData
            k2 = New EndResultData
            k3 = New EndResultData
            b1 = New EndResultData
            b2 = New EndResultData
            b3 = New EndResultData
            k_minus = New EndResultData
        End Sub

    End Class

    ''' <summary>
    ''' Holds a single Double result for one reagent or one sample.
    ''' </summary>
    Public Class EndResultData
        ''' <summary>
        ''' Nothing on a Double gives 0.0. A sample Res of 0 means at least one of its two processed
        ''' Ct values was 0.
        ''' </summary>
        Public Res As Double = Nothing

        ''' <summary>
        ''' The empty constructor leaves Res at its initializer value of 0.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class


    ''' <summary>
    ''' Samples is Nothing until ExecuteCalculate sizes it, and its last slot is always left
    ''' Nothing.
    ''' </summary>
    Public Class EndResultsData
        ''' <summary>
        ''' Sized by ExecuteCalculate to match the processed sample array, including its trailing
        ''' Nothing.
        ''' </summary>
        Public Samples As EndResultData()
        ''' <summary>
        ''' Set in the constructor and not replaced elsewhere in this code.
        ''' </summary>
        Public Reagents As ReagentsEndResultsData

        Public Sub New()
            ' Allocating all reagent results here lets Calculate read every Res without a null
            ' check.
            Reagents = New ReagentsEndResultsData
        End Sub

    End Class

End Class
