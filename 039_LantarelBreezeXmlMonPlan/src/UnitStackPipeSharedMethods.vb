' Looks up monitoring-plan records held by an IUnitStackPipe location: components, monitoring
' systems, spans, formulas, methods, defaults and loads, selected by identifier, type code and
' date-hour. Every function is Shared and takes the location as its first argument. Most of them
' scan the location's collections in list order and keep a record when its BeginDateHour_ to
' EndDateHour_ range holds the timestamp (both ends inclusive) or overlaps the requested range.
' They return the first hit, a filtered list or array, a Boolean, or a DPA filled over each
' record's dates. Several lookups chain: a system's component links carry a CID that is resolved
' against the location's components through FindComponent_. No function here keeps state of its
' own, so the functions can be called in any order.
Imports Lantarel.Common
Imports Lantarel.Common.General

''' <summary>
''' Groups the lookup functions; being Friend, the class is reachable only from code in the same
''' assembly.
''' </summary>
Friend Class UnitStackPipeSharedMethods

    ''' <summary>
    ''' Private and empty so the class cannot be instantiated; every other member is Shared and
    ''' receives the location explicitly.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the first component whose CID_ equals cid, scanning usp.ComponentData in list order.
    ''' An empty or Nothing cid returns Nothing at once without scanning, so a blank identifier on a
    ''' component link never resolves to a component.
    ''' </summary>
    Public Shared Function FindComponent_(usp As IUnitStackPipe, cid As String) As ComponentData
        'Copied to BreezeTracker Pipe
        If String.IsNullOrEmpty(cid) Then Return Nothing
        For Each c As ComponentData In usp.ComponentData
            ' If two components share a CID, the one earlier in the list always wins.
            If c.CID_() = cid Then Return c
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the component of componentTypeCode in use at tstamp by going through monitoring
    ''' systems rather than components. A system must be active at tstamp, then one of its component
    ''' links must be active at tstamp, then the link's CID must resolve to a component of the
    ''' wanted type. The first such component, in system order then link order, is returned; if a
    ''' location has two active components of the same type, the one linked first is returned.
    ''' </summary>
    Public Shared Function FindComponent_(usp As IUnitStackPipe, componentTypeCode As ComponentTypeCodeType, tstamp As Date) As ComponentData
        'Copied to BreezeTracker Pipe
        For Each monsys As MonitoringSystemData In usp.MonitoringSystemData
            ' Both bounds are inclusive: a system whose EndDateHour_ is 10:00 still counts for a
            ' tstamp of exactly 10:00.
            If tstamp >= monsys.BeginDateHour_ AndAlso tstamp <= monsys.EndDateHour_ Then
                For Each mscd As MonitoringSystemComponentData In monsys.MonitoringSystemComponentData
                    If tstamp >= mscd.BeginDateHour_ AndAlso tstamp <= mscd.EndDateHour_ Then
                        'Found a matching monitoring system component data in the monitoring
                        'system and tstamp range, now find that component from the unit's
                        'component data:
                        Dim comp As ComponentData = usp.FindComponent_(mscd.CID_)
                        ' A link whose CID resolves to no component, or to one of another type, is
                        ' passed over, and the search goes on with the next link.
                        If comp IsNot Nothing AndAlso comp.ComponentTypeCode = componentTypeCode Then Return comp
                    End If
                Next
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches MID_ against mid over usp.MonitoringSystemData and returns the first hit, ignoring
    ''' dates. An empty or Nothing mid returns Nothing without scanning.
    ''' </summary>
    Public Shared Function FindMonSystem_(usp As IUnitStackPipe, mid As String) As MonitoringSystemData
        'Copied to BreezeTracker Pipe
        If String.IsNullOrEmpty(mid) Then Return Nothing
        For Each msd As MonitoringSystemData In usp.MonitoringSystemData
            If msd.MID_ = mid Then Return msd
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Turns an array of system identifiers into a parallel array of system records with the same
    ''' begin date, count and interval, so index K of the result covers the same timestamp as index
    ''' K of MIDs. A Nothing MIDs gives Nothing rather than an empty result.
    ''' </summary>
    Public Shared Function FindMonSystemsDPA_(usp As IUnitStackPipe, MIDs As DPA(Of String)) As DPA(Of MonitoringSystemData)
        'Copied to BreezeTracker Pipe
        If MIDs Is Nothing Then Return Nothing
        Dim dpa As New DPA(Of MonitoringSystemData)("[BXMP-0013]", MIDs.BeginDate, MIDs.Count, MIDs.Interval)
        ' Caches the last system looked up, so consecutive indexes carrying the same identifier
        ' cost one search rather than one per index.
        Dim prevMon As MonitoringSystemData = Nothing
        ' The loop bound comes from the new array's Count, which was set from MIDs.Count, so every
        ' index of MIDs is visited.
        For K As Integer = 0 To dpa.Count - 1
            Dim MID As String = MIDs.GetValue(K)
            ' Indexes with an empty identifier are left unset in the result and do not disturb the
            ' cached system.
            If String.IsNullOrEmpty(MID) Then Continue For
            ' A new search runs only when the identifier changes or the previous search found
            ' nothing. For example, identifiers A, A, A, B search twice: once for A at index 0 and
            ' once for B at index 3.
            If prevMon Is Nothing OrElse prevMon.MID_ <> MID Then
                prevMon = FindMonSystem_(usp, MID)
            End If
            If prevMon IsNot Nothing Then
                Dim tstamp As Date = dpa.TimestampForIndex(K)
                ' The identifier alone is not enough: a slot is filled only when its own timestamp
                ' lies inside the system's inclusive date range. An identifier that runs past its
                ' system's end therefore leaves the later slots unset.
                If tstamp >= prevMon.BeginDateHour_ AndAlso
                        tstamp <= prevMon.EndDateHour_ Then
                    dpa.SetValue(K, prevMon)
                End If
            End If
        Next
        Return dpa
    End Function

    ''' <summary>
    ''' Returns the first system in list order that has designation P, is active at tstamp
    ''' (inclusive bounds) and has system type systype. Returns Nothing when none qualifies; systems
    ''' with any other designation are never returned here.
    ''' </summary>
    Public Shared Function FindPrimaryMonSystem_(usp As IUnitStackPipe, systype As SystemTypeCodeType, tstamp As Date) As MonitoringSystemData
        'Copied to BreezeTracker Pipe
        For Each msd As MonitoringSystemData In usp.MonitoringSystemData
            If msd.SystemDesignationCode <> SystemDesignationCodeType.P Then Continue For
            If tstamp < msd.BeginDateHour_ OrElse tstamp > msd.EndDateHour_ Then Continue For
            If msd.SystemTypeCode <> systype Then Continue For
            Return msd
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same tests as the overload above, with one more filter on the fuel code. The Visual Basic
    ''' string operator treats Nothing and an empty string as equal, so a Nothing fuelCode matches a
    ''' system whose FuelCode_ is empty.
    ''' </summary>
    Public Shared Function FindPrimaryMonSystem_(usp As IUnitStackPipe,
            systype As SystemTypeCodeType, tstamp As Date, fuelCode As String) As MonitoringSystemData
        'Copied to BreezeTracker Pipe
        For Each msd As MonitoringSystemData In usp.MonitoringSystemData
            If msd.SystemDesignationCode <> SystemDesignationCodeType.P Then Continue For
            If tstamp < msd.BeginDateHour_ OrElse tstamp > msd.EndDateHour_ Then Continue For
            If msd.SystemTypeCode <> systype Then Continue For
            If msd.FuelCode_ <> fuelCode Then Continue For
            Return msd
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Like FindPrimaryMonSystem_, but accepts only the PB designation. A P system of the same type
    ''' is never returned here, and a PB system is never returned by the P lookups.
    ''' </summary>
    Public Shared Function FindPrimaryBypassMonSystem_(usp As IUnitStackPipe, systype As SystemTypeCodeType, tstamp As Date) As MonitoringSystemData
        'Copied to BreezeTracker Pipe
        For Each msd As MonitoringSystemData In usp.MonitoringSystemData
            If msd.SystemDesignationCode <> SystemDesignationCodeType.PB Then Continue For
            If tstamp < msd.BeginDateHour_ OrElse tstamp > msd.EndDateHour_ Then Continue For
            If msd.SystemTypeCode <> systype Then Continue For
            Return msd
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves the components linked, at tstamp, to the system identified by mid, finding that
    ''' system by identifier through the interface. Nothing comes back when the system is unknown,
    ''' when tstamp falls outside its dates, or when no active link resolves to a component.
    ''' </summary>
    Public Shared Function FindComponentsInMonSystem_(usp As IUnitStackPipe, mid As String, tstamp As Date) As ComponentData()
        'Copied to BreezeTracker Pipe
        'Return Nothing if none found; return all found.

        Dim lst As New List(Of ComponentData)
        Dim MS As MonitoringSystemData = usp.FindMonSystem_(mid)
        If MS Is Nothing Then Return Nothing
        ' The system's own range is checked first; a link that is active while its system is not
        ' contributes nothing.
        If tstamp >= MS.BeginDateHour_ AndAlso
                tstamp <= MS.EndDateHour_ Then
            For Each mscd As MonitoringSystemComponentData In MS.MonitoringSystemComponentData
                If tstamp >= mscd.BeginDateHour_ AndAlso _
                        tstamp <= mscd.EndDateHour_ Then
                    Dim c As ComponentData = usp.FindComponent_(mscd.CID_)
                    ' Links with an unresolved CID are dropped. The list is not deduplicated, so
                    ' two active links to one CID put that component in twice.
                    If c IsNot Nothing Then lst.Add(c)
                End If
            Next
        End If
        ' An empty list becomes Nothing rather than an empty array, so callers test for Nothing
        ' instead of Length = 0.
        If lst.Count > 0 Then Return lst.ToArray
        Return Nothing
    End Function

    ''' <summary>
    ''' Walks every system active at tstamp and every one of its links active at tstamp, resolves
    ''' each CID, and gathers the distinct components of componentType.
    ''' </summary>
    Public Shared Function FindComponentsInUse_(usp As IUnitStackPipe, tstamp As Date, componentType As ComponentTypeCodeType) As ComponentData()
        'Copied to BreezeTracker Pipe
        'Find all components of the given component type that were in use
        'during the given timestamp. Return Nothing if none found;
        'return all found.

        Dim lst As New List(Of ComponentData)
        For Each msd As MonitoringSystemData In usp.MonitoringSystemData
            If tstamp >= msd.BeginDateHour_ AndAlso _
                    tstamp <= msd.EndDateHour_ Then
                For Each mscd As MonitoringSystemComponentData In msd.MonitoringSystemComponentData
                    If tstamp >= mscd.BeginDateHour_ AndAlso _
                            tstamp <= mscd.EndDateHour_ Then
                        Dim c As ComponentData = usp.FindComponent_(mscd.CID_)
                        ' The lst.Contains test keeps a component that is linked from several
                        ' active systems in the result only once.
                        If (c IsNot Nothing) AndAlso
                                (c.ComponentTypeCode = componentType) AndAlso
                                (Not lst.Contains(c)) Then
                            lst.Add(c)
                        End If
                    End If
                Next
            End If
        Next
        If lst.Count > 0 Then Return lst.ToArray
        Return Nothing
    End Function

    ''' <summary>
    ''' Range version: a system or link counts when its dates overlap the closed range tstampFirst
    ''' to tstampLast at all, not only when it covers the whole range. For example, with a range of
    ''' 08:00 to 12:00, a link ending at 09:00 and another beginning at 11:00 both count. A
    ''' component swapped out mid-range is therefore returned along with its replacement.
    ''' </summary>
    Public Shared Function FindComponentsInUse_(usp As IUnitStackPipe,
            tstampFirst As Date, tstampLast As Date, componentType As ComponentTypeCodeType) _
            As ComponentData()
        'Copied to BreezeTracker Pipe
        'Find all components of the given component type that were in use
        'during the range of timestamps. Return Nothing if none found;
        'return all found.

        Dim lst As New List(Of ComponentData)
        For Each msd As MonitoringSystemData In usp.MonitoringSystemData
            ' Overlap test: the record starts no later than tstampLast and ends no earlier than
            ' tstampFirst. Passing one value for both ends reduces it to the single-timestamp
            ' test.
            If tstampLast >= msd.BeginDateHour_ AndAlso _
                    tstampFirst <= msd.EndDateHour_ Then
                For Each mscd As MonitoringSystemComponentData In msd.MonitoringSystemComponentData
                    If tstampLast >= mscd.BeginDateHour_ AndAlso _
                            tstampFirst <= mscd.EndDateHour_ Then
                        Dim c As ComponentData = usp.FindComponent_(mscd.CID_)
                        If (c IsNot Nothing) AndAlso
                                (c.ComponentTypeCode = componentType) AndAlso
                                (Not lst.Contains(c)) Then
                            lst.Add(c)
                        End If
                    End If
                Next
            End If
        Next
        If lst.Count > 0 Then Return lst.ToArray
        Return Nothing
    End Function

    ''' <summary>
    ''' Same walk and deduplication as the single-timestamp overload, with a moisture-basis filter
    ''' applied to each component of the right type before it is added.
    ''' </summary>
    Public Shared Function FindComponentsInUse_(usp As IUnitStackPipe,
            tstamp As Date, componentType As ComponentTypeCodeType,
            findDryBasis As Boolean, findWetBasis As Boolean, findNonBasis As Boolean) _
            As ComponentData()
        'Copied to BreezeTracker Pipe
        'Find all components of the given component type that were in use
        'during the given timestamp. Also, for those found, include only
        'those that meet the moisture basis criteria. Return
        'Nothing if none found; return all found.
        'Params:
        '   findDryBasis: if True, include dry basis (basis code D or B)
        '   findWetBasis: if True, include Wet basis (basis code W or B)
        '   findNonBasis: if True, include Non-basis (no basis code)

        Dim lst As New List(Of ComponentData)
        For Each msd As MonitoringSystemData In usp.MonitoringSystemData
            If tstamp >= msd.BeginDateHour_ AndAlso _
                    tstamp <= msd.EndDateHour_ Then
                For Each mscd As MonitoringSystemComponentData In msd.MonitoringSystemComponentData
                    If tstamp >= mscd.BeginDateHour_ AndAlso _
                            tstamp <= mscd.EndDateHour_ Then
                        Dim c As ComponentData = usp.FindComponent_(mscd.CID_)
                        If c Is Nothing Then Continue For
                        If c.ComponentTypeCode <> componentType Then Continue For
                        'The component is of the right type; does it pass
                        'the moisture basis test?
                        Dim passed As Boolean = False
                        ' The non-basis flag is checked first and only for basis code none; a
                        ' component with a basis code falls through to the dry and wet tests.
                        ' Trace: with dry False, wet True and non False, a B component fails the
                        ' dry test, passes the wet test and is added. With the same flags, a
                        ' component with basis none fails all three tests and is left out.
                        If findNonBasis AndAlso c.BasisCode = BasisCodeType.none Then
                            passed = True
                        Else
                            ' Basis B satisfies either the dry or the wet flag, so asking for dry
                            ' only still returns a component reported on both bases.
                            If findDryBasis AndAlso
                                    (c.BasisCode = BasisCodeType.D OrElse
                                    c.BasisCode = BasisCodeType.B) Then
                                passed = True
                            ElseIf findWetBasis AndAlso
                                    (c.BasisCode = BasisCodeType.W OrElse
                                    c.BasisCode = BasisCodeType.B) Then
                                passed = True
                            End If
                        End If
                        If passed Then
                            If Not lst.Contains(c) Then
                                lst.Add(c)
                            End If
                        End If
                    End If
                Next
            End If
        Next
        If lst.Count > 0 Then Return lst.ToArray
        Return Nothing
    End Function


    ''' <summary>
    ''' Builds a new CO2ConcUsage for the location at one timestamp; all the work happens in that
    ''' type's constructor, and each call yields a separate object.
    ''' </summary>
    Public Shared Function GetCO2Usage_(usp As IUnitStackPipe, tstamp As Date) As CO2ConcUsage
        'Copied to BreezeTracker Pipe
        Return New CO2ConcUsage(usp, tstamp)
    End Function

    ''' <summary>
    ''' Range form, handing both bounds to the CO2ConcUsage constructor.
    ''' </summary>
    Public Shared Function GetCO2Usage_(usp As IUnitStackPipe, firstTStamp As Date, lastTStamp As Date) As CO2ConcUsage
        'Copied to BreezeTracker Pipe
        Return New CO2ConcUsage(usp, firstTStamp, lastTStamp)
    End Function
    ''' <summary>
    ''' O2 counterpart of the CO2 usage, built by the O2ConcUsage constructor at one timestamp.
    ''' </summary>
    Public Shared Function GetO2Usage_(usp As IUnitStackPipe, tstamp As Date) As O2ConcUsage
        'Copied to BreezeTracker Pipe
        Return New O2ConcUsage(usp, tstamp)
    End Function

    ''' <summary>
    ''' Range form of the O2 usage, passing both bounds to O2ConcUsage.
    ''' </summary>
    Public Shared Function GetO2Usage_(usp As IUnitStackPipe, firstTStamp As Date, lastTStamp As Date) As O2ConcUsage
        'Copied to BreezeTracker Pipe
        Return New O2ConcUsage(usp, firstTStamp, lastTStamp)
    End Function

    ''' <summary>
    ''' Returns the first span in list order whose component type matches and whose inclusive date
    ''' range holds tstamp. Passing SpanScaleCodeType.none as spanScaleCode accepts any scale, and
    ''' then the matching scale listed first wins; any other value must equal the span's scale
    ''' exactly.
    ''' </summary>
    Public Shared Function FindSpan_(usp As IUnitStackPipe, componentTypeCode As SpanComponentTypeCodeType, spanScaleCode As SpanScaleCodeType, tstamp As Date) As MonitoringSpanData
        'Copied to BreezeTracker Pipe
        For Each msnd As MonitoringSpanData In usp.MonitoringSpanData
            If msnd.ComponentTypeCode = componentTypeCode Then
                If msnd.SpanScaleCode = spanScaleCode OrElse spanScaleCode = SpanScaleCodeType.none Then
                    If tstamp >= msnd.BeginDateHour_ AndAlso tstamp <= msnd.EndDateHour_ Then
                        Return msnd
                    End If
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects every span of componentTypeCode in list order, whatever its dates and scale. No
    ''' match returns Nothing rather than an empty list, unlike the fuel-list functions further
    ''' down, which return empty lists.
    ''' </summary>
    Public Shared Function FindSpans_(usp As IUnitStackPipe, componentTypeCode As SpanComponentTypeCodeType) As List(Of MonitoringSpanData)
        'Copied to BreezeTracker Pipe

        Dim lst As New List(Of MonitoringSpanData)
        For Each msnd As MonitoringSpanData In usp.MonitoringSpanData
            If msnd.ComponentTypeCode = componentTypeCode Then
                lst.Add(msnd)
            End If
        Next
        If lst.Count = 0 Then Return Nothing
        Return lst
    End Function

    ''' <summary>
    ''' As above, but keeps only spans whose inclusive date range holds tstamp. There is still no
    ''' scale filter, so several scales active at once all come back.
    ''' </summary>
    Public Shared Function FindSpans_(usp As IUnitStackPipe, componentTypeCode As SpanComponentTypeCodeType, tstamp As Date) As List(Of MonitoringSpanData)
        'Copied to BreezeTracker Pipe

        Dim lst As New List(Of MonitoringSpanData)
        For Each msnd As MonitoringSpanData In usp.MonitoringSpanData
            If msnd.ComponentTypeCode = componentTypeCode Then
                If msnd.BeginDateHour_ <= tstamp AndAlso msnd.EndDateHour_ >= tstamp Then
                    lst.Add(msnd)
                End If
            End If
        Next
        If lst.Count = 0 Then Return Nothing
        Return lst
    End Function

    ''' <summary>
    ''' Finds spans for a component identifier by mapping the component's type to a span component
    ''' type and deferring to the type-only overload. DP components map to FLOW, so a DP component
    ''' gets flow spans. An unknown identifier, or a component type outside the mapped cases, leaves
    ''' ctcode without a value and returns Nothing.
    ''' </summary>
    Public Shared Function FindSpans_(usp As IUnitStackPipe, componentID As String) As List(Of MonitoringSpanData)
        'Copied to BreezeTracker Pipe
        Dim c As ComponentData = usp.FindComponent_(componentID)
        ' Nullable, so that "no mapping" can be told apart from every real span component type
        ' value.
        Dim ctcode As SpanComponentTypeCodeType? = Nothing
        If c IsNot Nothing Then
            Select Case c.ComponentTypeCode
                Case ComponentTypeCodeType.CO2
                    ctcode = SpanComponentTypeCodeType.CO2
                Case ComponentTypeCodeType.DP, ComponentTypeCodeType.FLOW
                    ctcode = SpanComponentTypeCodeType.FLOW
                Case ComponentTypeCodeType.NOX
                    ctcode = SpanComponentTypeCodeType.NOX
                Case ComponentTypeCodeType.O2
                    ctcode = SpanComponentTypeCodeType.O2
                Case ComponentTypeCodeType.SO2
                    ctcode = SpanComponentTypeCodeType.SO2
            End Select
        End If
        If ctcode.HasValue Then
            Return FindSpans_(usp, ctcode.Value)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Timestamp form of the identifier lookup: the same type mapping, then the dated type-only
    ''' overload, so only spans whose dates hold tstamp are returned.
    ''' </summary>
    Public Shared Function FindSpans_(usp As IUnitStackPipe, componentID As String, tstamp As Date) As List(Of MonitoringSpanData)
        'Copied to BreezeTracker Pipe
        Dim c As ComponentData = usp.FindComponent_(componentID)
        Dim ctcode As SpanComponentTypeCodeType? = Nothing
        If c IsNot Nothing Then
            Select Case c.ComponentTypeCode
                Case ComponentTypeCodeType.CO2
                    ctcode = SpanComponentTypeCodeType.CO2
                Case ComponentTypeCodeType.DP, ComponentTypeCodeType.FLOW
                    ctcode = SpanComponentTypeCodeType.FLOW
                Case ComponentTypeCodeType.NOX
                    ctcode = SpanComponentTypeCodeType.NOX
                Case ComponentTypeCodeType.O2
                    ctcode = SpanComponentTypeCodeType.O2
                Case ComponentTypeCodeType.SO2
                    ctcode = SpanComponentTypeCodeType.SO2
            End Select
        End If
        If ctcode.HasValue Then
            Return FindSpans_(usp, ctcode.Value, tstamp)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Reports whether any span of the given type and scale overlaps firstTStamp to lastTStamp,
    ''' with SpanScaleCodeType.none again acting as a wildcard for scale. The
    ''' lookForDefaultHighRange flag splits spans into two disjoint groups: True counts only spans
    ''' that have a DefaultHighRange_ value, and False counts only spans that lack one.
    ''' </summary>
    Public Shared Function IsSpanDefined_(usp As IUnitStackPipe, componentTypeCode As SpanComponentTypeCodeType, spanScaleCode As SpanScaleCodeType, firstTStamp As Date, lastTStamp As Date, lookForDefaultHighRange As Boolean) As Boolean
        'Copied to BreezeTracker Pipe
        For Each msnd As MonitoringSpanData In usp.MonitoringSpanData
            If msnd.ComponentTypeCode = componentTypeCode Then
                If msnd.SpanScaleCode = spanScaleCode OrElse spanScaleCode = SpanScaleCodeType.none Then
                    If lastTStamp >= msnd.BeginDateHour_ AndAlso firstTStamp <= msnd.EndDateHour_ Then
                        ' Trace of the four cases. Flag True with a value present passes both
                        ' Continue tests and returns True. Flag True with no value hits the second
                        ' Continue. Flag False with a value present enters the block and hits the
                        ' first Continue. Flag False with no value skips the block and returns
                        ' True.
                        If lookForDefaultHighRange OrElse msnd.DefaultHighRange_.HasValue Then
                            If Not lookForDefaultHighRange Then Continue For
                            If Not msnd.DefaultHighRange_.HasValue Then Continue For
                        End If
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Asks the component search for O2 components active at tstamp on a dry or wet basis, leaving
    ''' out components with no basis, then checks whether the set covers both bases.
    ''' </summary>
    Public Shared Function AreBothO2WetAndDryComponentsDefined_(usp As IUnitStackPipe, tstamp As Date) As Boolean
        'Copied to BreezeTracker Pipe

        Dim foundDry As Boolean, foundWet As Boolean
        Dim comps As ComponentData() = usp.FindComponentsInUse_(tstamp, ComponentTypeCodeType.O2, True, True, False)
        If comps Is Nothing Then Return False
        For Each c As ComponentData In comps
            Select Case c.BasisCode
                ' One B component sets both flags, so it alone answers True. Otherwise a D
                ' component and a W component are both needed, in either order, and the loop stops
                ' as soon as both have been seen.
                Case BasisCodeType.B : foundDry = True : foundWet = True
                Case BasisCodeType.D : foundDry = True
                Case BasisCodeType.W : foundWet = True
            End Select
            If foundDry AndAlso foundWet Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Single-timestamp form: passes tstamp as both ends, which turns the overlap test below into
    ''' an inclusive point-in-range test.
    ''' </summary>
    Public Shared Function IsFormulaDefined_(usp As IUnitStackPipe, category As FormulaCategory, tstamp As Date) As Boolean
        'Copied to BreezeTracker Pipe
        Return IsFormulaDefined_(usp, category, tstamp, tstamp)
    End Function

    ''' <summary>
    ''' Reports whether any formula record overlapping the range fits category. Each category names
    ''' a set of formula codes and, for most, a required parameter code, and the first record that
    ''' fits returns True. A category with no Case below never matches, and the function returns
    ''' False for it.
    ''' </summary>
    Public Shared Function IsFormulaDefined_(usp As IUnitStackPipe, category As FormulaCategory, firstTStamp As Date, lastTStamp As Date) As Boolean
        'Copied to BreezeTracker Pipe
        For Each f As MonitoringFormulaData In usp.MonitoringFormulaData
            If lastTStamp >= f.BeginDateHour_ AndAlso _
                    firstTStamp <= f.EndDateHour_ Then
                ' The date test runs before the category test, so a formula that fits the category
                ' but lies outside the range is ignored.
                Select Case category

                    Case FormulaCategory.HeatInputUsingCO2
                        If f.ParameterCode = FormulaParameterCodeType.HI Then
                            If f.FormulaCode = EquationCodeType.F15 OrElse f.FormulaCode = EquationCodeType.F16 Then Return True
                        End If

                    Case FormulaCategory.HeatInputUsingO2Dry
                        If f.ParameterCode = FormulaParameterCodeType.HI Then
                            If f.FormulaCode = EquationCodeType.F18 Then Return True
                        End If

                    Case FormulaCategory.HeatInputUsingO2Wet
                        If f.ParameterCode = FormulaParameterCodeType.HI Then
                            If f.FormulaCode = EquationCodeType.F17 Then Return True
                        End If

                    Case FormulaCategory.HeatInputUsingGas
                        If f.ParameterCode = FormulaParameterCodeType.HI Then
                            If f.FormulaCode = EquationCodeType.D6 OrElse f.FormulaCode = EquationCodeType.F20 Then Return True
                        End If

                    Case FormulaCategory.HeatInputUsingMassOil
                        If f.ParameterCode = FormulaParameterCodeType.HI Then
                            If f.FormulaCode = EquationCodeType.D8 OrElse f.FormulaCode = EquationCodeType.F19 Then Return True
                        End If

                    Case FormulaCategory.HeatInputUsingVolOil
                        If f.ParameterCode = FormulaParameterCodeType.HI Then
                            If f.FormulaCode = EquationCodeType.F19V Then Return True
                        End If

                    ' The NOx rate lists are split by diluent: the CO2 case takes Item196 to
                    ' Item199 and F6, while the O2 dry and wet cases below divide the remaining
                    ' Item19x codes, F5 and the D variants between them.
                    Case FormulaCategory.NOxRateUsingCO2
                        If f.ParameterCode = FormulaParameterCodeType.NOXR Then
                            If f.FormulaCode = EquationCodeType.Item196 OrElse _
                                    f.FormulaCode = EquationCodeType.Item197 OrElse _
                                    f.FormulaCode = EquationCodeType.F6 OrElse _
                                    f.FormulaCode = EquationCodeType.Item198 OrElse _
                                    f.FormulaCode = EquationCodeType.Item199 Then Return True
                        End If

                    Case FormulaCategory.NOxRateUsingO2Dry
                        If f.ParameterCode = FormulaParameterCodeType.NOXR Then
                            If f.FormulaCode = EquationCodeType.Item191 OrElse _
                                    f.FormulaCode = EquationCodeType.F5 OrElse _
                                    f.FormulaCode = EquationCodeType.Item194 Then Return True
                        End If

                    Case FormulaCategory.NOxRateUsingO2Wet
                        If f.ParameterCode = FormulaParameterCodeType.NOXR Then
                            If f.FormulaCode = EquationCodeType.Item195 OrElse _
                                    f.FormulaCode = EquationCodeType.Item195D OrElse _
                                    f.FormulaCode = EquationCodeType.Item192 OrElse _
                                    f.FormulaCode = EquationCodeType.Item193 OrElse _
                                    f.FormulaCode = EquationCodeType.Item193D Then Return True
                        End If

                    ' This category accepts either F14A or F14B, while the two that follow split
                    ' them: F14A alone for the Dry category and F14B alone for the Wet category.
                    Case FormulaCategory.CO2ConcUsingO2
                        If f.ParameterCode = FormulaParameterCodeType.CO2C Then
                            If f.FormulaCode = EquationCodeType.F14A OrElse _
                                    f.FormulaCode = EquationCodeType.F14B Then Return True
                        End If

                    Case FormulaCategory.CO2ConcUsingO2Dry
                        If f.ParameterCode = FormulaParameterCodeType.CO2C Then
                            If f.FormulaCode = EquationCodeType.F14A Then Return True
                        End If

                    Case FormulaCategory.CO2ConcUsingO2Wet
                        If f.ParameterCode = FormulaParameterCodeType.CO2C Then
                            If f.FormulaCode = EquationCodeType.F14B Then Return True
                        End If

                    Case FormulaCategory.CO2MassUsingF2
                        ' F2 and F11 count here with parameter CO2 (as a plan carries them) or
                        ' none; F14B only when no parameter code is set. F14B under CO2C is
                        ' matched by the CO2Conc categories instead.
                        If f.ParameterCode = FormulaParameterCodeType.none OrElse f.ParameterCode = FormulaParameterCodeType.CO2 Then
                            If f.FormulaCode = EquationCodeType.F2 Then Return True
                        End If

                    Case FormulaCategory.CO2MassUsingF11
                        If f.ParameterCode = FormulaParameterCodeType.none OrElse f.ParameterCode = FormulaParameterCodeType.CO2 Then
                            If f.FormulaCode = EquationCodeType.F11 Then Return True
                        End If

                    Case FormulaCategory.CO2ConcUsingF14B
                        If f.ParameterCode = FormulaParameterCodeType.none Then
                            If f.FormulaCode = EquationCodeType.F14B Then Return True
                        End If

                    ' Either F31 or M1K qualifies, but only under parameter code H2O; the same
                    ' codes under another parameter do not count.
                    Case FormulaCategory.MoistureUsingWetDryO2
                        If f.ParameterCode = FormulaParameterCodeType.H2O Then
                            If f.FormulaCode = EquationCodeType.F31 OrElse f.FormulaCode = EquationCodeType.M1K Then Return True
                        End If

                    ' These factor categories need no parameter code, except F8, which counts only
                    ' with FD here and only with FC in the Fc category. An F8 with any other
                    ' parameter code satisfies neither.
                    Case FormulaCategory.AnyFormulaUsingFdFactor
                        If f.FormulaCode = EquationCodeType.Item191 OrElse _
                                f.FormulaCode = EquationCodeType.F5 OrElse _
                                f.FormulaCode = EquationCodeType.Item193 OrElse _
                                f.FormulaCode = EquationCodeType.Item193D OrElse _
                                f.FormulaCode = EquationCodeType.Item194 OrElse _
                                f.FormulaCode = EquationCodeType.Item195 OrElse _
                                f.FormulaCode = EquationCodeType.Item195D OrElse _
                                f.FormulaCode = EquationCodeType.F14A OrElse _
                                f.FormulaCode = EquationCodeType.F14B OrElse _
                                f.FormulaCode = EquationCodeType.F17 OrElse _
                                f.FormulaCode = EquationCodeType.F18 OrElse _
                                (f.FormulaCode = EquationCodeType.F8 AndAlso f.ParameterCode = FormulaParameterCodeType.FD) Then Return True

                    Case FormulaCategory.AnyFormulaUsingFcFactor
                        If f.FormulaCode = EquationCodeType.Item196 OrElse _
                                f.FormulaCode = EquationCodeType.Item197 OrElse _
                                f.FormulaCode = EquationCodeType.F6 OrElse _
                                f.FormulaCode = EquationCodeType.Item198 OrElse _
                                f.FormulaCode = EquationCodeType.Item199 OrElse _
                                f.FormulaCode = EquationCodeType.F14A OrElse _
                                f.FormulaCode = EquationCodeType.F14B OrElse _
                                f.FormulaCode = EquationCodeType.F15 OrElse _
                                f.FormulaCode = EquationCodeType.F16 OrElse _
                                (f.FormulaCode = EquationCodeType.F8 AndAlso f.ParameterCode = FormulaParameterCodeType.FC) OrElse _
                                f.FormulaCode = EquationCodeType.G4 Then Return True
                    ' A single code, Item192, qualifies for the Fw category, with any parameter
                    ' code.
                    Case FormulaCategory.AnyFormulaUsingFwFactor
                        If f.FormulaCode = EquationCodeType.Item192 Then Return True

                    ' The proration categories match F8 alone, told apart by its parameter code,
                    ' so one F8 record satisfies at most one of the two.
                    Case FormulaCategory.FcFactorProration
                        If f.FormulaCode = EquationCodeType.F8 AndAlso f.ParameterCode = FormulaParameterCodeType.FC Then Return True

                    Case FormulaCategory.FdFactorProration
                        If f.FormulaCode = EquationCodeType.F8 AndAlso f.ParameterCode = FormulaParameterCodeType.FD Then Return True

                    ' The SO2 rate categories accept either parameter code of the pair SO2RH or
                    ' SO2RE. Their equation lists mirror the NOx rate lists without F5 and F6.
                    Case FormulaCategory.SO2RateUsingCO2
                        If f.ParameterCode = FormulaParameterCodeType.SO2RH OrElse f.ParameterCode = FormulaParameterCodeType.SO2RE Then
                            If f.FormulaCode = EquationCodeType.Item196 OrElse _
                                    f.FormulaCode = EquationCodeType.Item197 OrElse _
                                    f.FormulaCode = EquationCodeType.Item198 OrElse _
                                    f.FormulaCode = EquationCodeType.Item199 Then Return True
                        End If

                    ' The plain O2 category is the union of the dry list (Item191, Item194) and
                    ' the wet list that follows. Any record that passes the dry or the wet
                    ' category therefore also passes this one.
                    Case FormulaCategory.SO2RateUsingO2
                        If f.ParameterCode = FormulaParameterCodeType.SO2RH OrElse f.ParameterCode = FormulaParameterCodeType.SO2RE Then
                            If f.FormulaCode = EquationCodeType.Item191 OrElse _
                                    f.FormulaCode = EquationCodeType.Item194 OrElse _
                                    f.FormulaCode = EquationCodeType.Item192 OrElse _
                                    f.FormulaCode = EquationCodeType.Item193 OrElse _
                                    f.FormulaCode = EquationCodeType.Item193D OrElse _
                                    f.FormulaCode = EquationCodeType.Item195 OrElse _
                                    f.FormulaCode = EquationCodeType.Item195D Then Return True
                        End If

                    Case FormulaCategory.SO2RateUsingO2Dry
                        If f.ParameterCode = FormulaParameterCodeType.SO2RH OrElse f.ParameterCode = FormulaParameterCodeType.SO2RE Then
                            If f.FormulaCode = EquationCodeType.Item191 OrElse _
                                    f.FormulaCode = EquationCodeType.Item194 Then Return True
                        End If

                    Case FormulaCategory.SO2RateUsingO2Wet
                        If f.ParameterCode = FormulaParameterCodeType.SO2RH OrElse f.ParameterCode = FormulaParameterCodeType.SO2RE Then
                            If f.FormulaCode = EquationCodeType.Item192 OrElse _
                                    f.FormulaCode = EquationCodeType.Item193 OrElse _
                                    f.FormulaCode = EquationCodeType.Item193D OrElse _
                                    f.FormulaCode = EquationCodeType.Item195 OrElse _
                                    f.FormulaCode = EquationCodeType.Item195D Then Return True
                        End If

                    ' The PM rate categories use the same equation lists as the SO2 rate
                    ' categories and differ only in accepting PMRH or PMRE as the parameter code.
                    Case FormulaCategory.PMRateUsingCO2
                        If f.ParameterCode = FormulaParameterCodeType.PMRH OrElse f.ParameterCode = FormulaParameterCodeType.PMRE Then
                            If f.FormulaCode = EquationCodeType.Item196 OrElse _
                                    f.FormulaCode = EquationCodeType.Item197 OrElse _
                                    f.FormulaCode = EquationCodeType.Item198 OrElse _
                                    f.FormulaCode = EquationCodeType.Item199 Then Return True
                        End If

                    Case FormulaCategory.PMRateUsingO2
                        If f.ParameterCode = FormulaParameterCodeType.PMRH OrElse f.ParameterCode = FormulaParameterCodeType.PMRE Then
                            If f.FormulaCode = EquationCodeType.Item191 OrElse _
                                    f.FormulaCode = EquationCodeType.Item194 OrElse _
                                    f.FormulaCode = EquationCodeType.Item192 OrElse _
                                    f.FormulaCode = EquationCodeType.Item193 OrElse _
                                    f.FormulaCode = EquationCodeType.Item193D OrElse _
                                    f.FormulaCode = EquationCodeType.Item195 OrElse _
                                    f.FormulaCode = EquationCodeType.Item195D Then Return True
                        End If

                    Case FormulaCategory.PMRateUsingO2Dry
                        If f.ParameterCode = FormulaParameterCodeType.PMRH OrElse f.ParameterCode = FormulaParameterCodeType.PMRE Then
                            If f.FormulaCode = EquationCodeType.Item191 OrElse f.FormulaCode = EquationCodeType.Item194 Then Return True
                        End If

                    Case FormulaCategory.PMRateUsingO2Wet
                        If f.ParameterCode = FormulaParameterCodeType.PMRH OrElse f.ParameterCode = FormulaParameterCodeType.PMRE Then
                            If f.FormulaCode = EquationCodeType.Item192 OrElse _
                                    f.FormulaCode = EquationCodeType.Item193 OrElse _
                                    f.FormulaCode = EquationCodeType.Item193D OrElse _
                                    f.FormulaCode = EquationCodeType.Item195 OrElse _
                                    f.FormulaCode = EquationCodeType.Item195D Then Return True
                        End If

                End Select
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Matches one equation code at a single timestamp with inclusive bounds, whatever the record's
    ''' parameter code.
    ''' </summary>
    Public Shared Function IsFormulaDefined_(usp As IUnitStackPipe, equationCode As EquationCodeType, tstamp As Date) As Boolean
        'Copied to BreezeTracker Pipe
        For Each f As MonitoringFormulaData In usp.MonitoringFormulaData
            If f.FormulaCode = equationCode Then
                If tstamp >= f.BeginDateHour_ AndAlso tstamp <= f.EndDateHour_ Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Adds an exact parameter-code match to the equation-code test; both must hold on the same
    ''' record.
    ''' </summary>
    Public Shared Function IsFormulaDefined_(usp As IUnitStackPipe, equationCode As EquationCodeType, parameterCode As FormulaParameterCodeType, tstamp As Date) As Boolean
        'Copied to BreezeTracker Pipe
        For Each f As MonitoringFormulaData In usp.MonitoringFormulaData
            If f.FormulaCode = equationCode AndAlso f.ParameterCode = parameterCode Then
                If tstamp >= f.BeginDateHour_ AndAlso tstamp <= f.EndDateHour_ Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Range form of the equation-code check: any overlap of the record's dates with beginTStamp to
    ''' endTStamp counts.
    ''' </summary>
    Public Shared Function IsFormulaDefined_(usp As IUnitStackPipe, equationCode As EquationCodeType, beginTStamp As Date, endTStamp As Date) As Boolean
        'Copied to BreezeTracker Pipe
        For Each f As MonitoringFormulaData In usp.MonitoringFormulaData
            If f.FormulaCode = equationCode Then
                If endTStamp >= f.BeginDateHour_ AndAlso beginTStamp <= f.EndDateHour_ Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Range form that requires both the equation code and the parameter code on one record that
    ''' overlaps the range.
    ''' </summary>
    Public Shared Function IsFormulaDefined_(usp As IUnitStackPipe, equationCode As EquationCodeType, parameterCode As FormulaParameterCodeType, beginTStamp As Date, endTStamp As Date) As Boolean
        'Copied to BreezeTracker Pipe
        For Each f As MonitoringFormulaData In usp.MonitoringFormulaData
            If f.FormulaCode = equationCode AndAlso f.ParameterCode = parameterCode Then
                If endTStamp >= f.BeginDateHour_ AndAlso beginTStamp <= f.EndDateHour_ Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the first formula whose FormulaID equals formulaID, ignoring dates. Empty or Nothing
    ''' identifiers return Nothing without scanning.
    ''' </summary>
    Public Shared Function FindFormula_(usp As IUnitStackPipe, formulaID As String) As MonitoringFormulaData
        'Copied to BreezeTracker Pipe
        If String.IsNullOrEmpty(formulaID) Then Return Nothing
        For Each f As MonitoringFormulaData In usp.MonitoringFormulaData
            If f.FormulaID = formulaID Then Return f
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first formula of the equation code whose inclusive range holds tstamp. If two
    ''' records of that code are active at once, the one listed first wins.
    ''' </summary>
    Public Shared Function FindFormula_(usp As IUnitStackPipe, equationCode As EquationCodeType, tstamp As Date) As MonitoringFormulaData
        'Copied to BreezeTracker Pipe
        For Each f As MonitoringFormulaData In usp.MonitoringFormulaData
            If f.FormulaCode = equationCode Then
                If tstamp >= f.BeginDateHour_ AndAlso _
                         tstamp <= f.EndDateHour_ Then Return f
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' As above, but the parameter code must match too, which picks between records that share an
    ''' equation code.
    ''' </summary>
    Public Shared Function FindFormula_(usp As IUnitStackPipe, equationCode As EquationCodeType, parameterCode As FormulaParameterCodeType, tstamp As Date) As MonitoringFormulaData
        'Copied to BreezeTracker Pipe
        For Each f As MonitoringFormulaData In usp.MonitoringFormulaData
            If f.FormulaCode = equationCode AndAlso f.ParameterCode = parameterCode Then
                If tstamp >= f.BeginDateHour_ AndAlso _
                         tstamp <= f.EndDateHour_ Then Return f
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Point form: tstamp is passed as both ends of the range overload.
    ''' </summary>
    Public Shared Function IsMonMethodDefined_(usp As IUnitStackPipe, category As MonMethodCategory, tstamp As Date) As Boolean
        'Copied to BreezeTracker Pipe
        Return IsMonMethodDefined_(usp, category, tstamp, tstamp)
    End Function


    ''' <summary>
    ''' Keeps each method record that overlaps the range and asks DoesCategoryMatchMonMethod whether
    ''' it fits category; the first fit returns True.
    ''' </summary>
    Public Shared Function IsMonMethodDefined_(usp As IUnitStackPipe,
            category As MonMethodCategory, firstTStamp As Date, lastTStamp As Date) As Boolean
        'Copied to BreezeTracker Pipe
        For Each m As MonitoringMethodData In usp.MonitoringMethodData
            If lastTStamp >= m.BeginDateHour_ AndAlso firstTStamp <= m.EndDateHour_ Then
                If DoesCategoryMatchMonMethod(category, m) Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Direct form with no category: an exact parameter code and method code pair on one record
    ''' that overlaps the range.
    ''' </summary>
    Public Shared Function IsMonMethodDefined_(usp As IUnitStackPipe, _
            paramCode As MethodParameterCodeType, methodCode As MethodCodeType, _
            firstTStamp As Date, lastTStamp As Date) As Boolean
        'Copied to BreezeTracker Pipe
        For Each m As MonitoringMethodData In usp.MonitoringMethodData
            If m.ParameterCode = paramCode AndAlso m.MonitoringMethodCode = methodCode Then
                If lastTStamp >= m.BeginDateHour_ AndAlso firstTStamp <= m.EndDateHour_ Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Maps a category to a test on one method record's parameter, method, substitute-data or
    ''' bypass-approach code. The _any categories test the parameter alone, while the paired
    ''' categories test the parameter and method together. A category without a Case here returns
    ''' False.
    ''' </summary>
    Private Shared Function DoesCategoryMatchMonMethod(category As MonMethodCategory, monmethod As MonitoringMethodData) As Boolean
        Select Case category
            Case MonMethodCategory.AnyAD
                ' AnyAD ignores the parameter code and accepts both AD and ADCALC.
                If monmethod.MonitoringMethodCode = MethodCodeType.AD OrElse monmethod.MonitoringMethodCode = MethodCodeType.ADCALC Then Return True

            Case MonMethodCategory.CO2_AD
                If monmethod.ParameterCode = MethodParameterCodeType.CO2 AndAlso monmethod.MonitoringMethodCode = MethodCodeType.AD Then Return True

            Case MonMethodCategory.CO2_CEM
                If monmethod.ParameterCode = MethodParameterCodeType.CO2 AndAlso monmethod.MonitoringMethodCode = MethodCodeType.CEM Then Return True

            Case MonMethodCategory.CO2_any
                If monmethod.ParameterCode = MethodParameterCodeType.CO2 Then Return True

            Case MonMethodCategory.HI_AD
                If monmethod.ParameterCode = MethodParameterCodeType.HI AndAlso monmethod.MonitoringMethodCode = MethodCodeType.AD Then Return True

            Case MonMethodCategory.HI_ADCALC
                If monmethod.ParameterCode = MethodParameterCodeType.HI AndAlso monmethod.MonitoringMethodCode = MethodCodeType.ADCALC Then Return True

            Case MonMethodCategory.HI_CEM
                If monmethod.ParameterCode = MethodParameterCodeType.HI AndAlso monmethod.MonitoringMethodCode = MethodCodeType.CEM Then Return True

            Case MonMethodCategory.HI_CALC
                If monmethod.ParameterCode = MethodParameterCodeType.HI AndAlso monmethod.MonitoringMethodCode = MethodCodeType.CALC Then Return True

            Case MonMethodCategory.HI_any
                If monmethod.ParameterCode = MethodParameterCodeType.HI Then Return True

            Case MonMethodCategory.Moisture_Default
                If monmethod.ParameterCode = MethodParameterCodeType.H2O AndAlso monmethod.MonitoringMethodCode = MethodCodeType.MDF Then Return True

            Case MonMethodCategory.Moisture_Sensor
                If monmethod.ParameterCode = MethodParameterCodeType.H2O AndAlso monmethod.MonitoringMethodCode = MethodCodeType.MMS Then Return True

            Case MonMethodCategory.Moisture_Table
                If monmethod.ParameterCode = MethodParameterCodeType.H2O AndAlso monmethod.MonitoringMethodCode = MethodCodeType.MTB Then Return True

            Case MonMethodCategory.Moisture_WetDryO2
                If monmethod.ParameterCode = MethodParameterCodeType.H2O AndAlso monmethod.MonitoringMethodCode = MethodCodeType.MWD Then Return True

            Case MonMethodCategory.NOxMass_CEM
                If monmethod.ParameterCode = MethodParameterCodeType.NOX AndAlso monmethod.MonitoringMethodCode = MethodCodeType.CEM Then Return True

            Case MonMethodCategory.NOxMass_NOXR
                If monmethod.ParameterCode = MethodParameterCodeType.NOX AndAlso monmethod.MonitoringMethodCode = MethodCodeType.NOXR Then Return True

            Case MonMethodCategory.NOxMass_any
                If monmethod.ParameterCode = MethodParameterCodeType.NOX Then Return True

            Case MonMethodCategory.NOxRate_AE
                If monmethod.ParameterCode = MethodParameterCodeType.NOXR AndAlso monmethod.MonitoringMethodCode = MethodCodeType.AE Then Return True

            Case MonMethodCategory.NOxRate_CEM
                If monmethod.ParameterCode = MethodParameterCodeType.NOXR AndAlso monmethod.MonitoringMethodCode = MethodCodeType.CEM Then Return True

            Case MonMethodCategory.NOxRate_any
                If monmethod.ParameterCode = MethodParameterCodeType.NOXR Then Return True

            Case MonMethodCategory.SO2_AD
                If monmethod.ParameterCode = MethodParameterCodeType.SO2 AndAlso monmethod.MonitoringMethodCode = MethodCodeType.AD Then Return True

            Case MonMethodCategory.SO2_CEM
                If monmethod.ParameterCode = MethodParameterCodeType.SO2 AndAlso monmethod.MonitoringMethodCode = MethodCodeType.CEM Then Return True
            ' CEMF23 and F23 are separate categories; the plain SO2_CEM category does not accept
            ' CEMF23, although Flow_CEM and CEMS below do.
            Case MonMethodCategory.SO2_CEMF23
                If monmethod.ParameterCode = MethodParameterCodeType.SO2 AndAlso monmethod.MonitoringMethodCode = MethodCodeType.CEMF23 Then Return True
            Case MonMethodCategory.SO2_F23
                If monmethod.ParameterCode = MethodParameterCodeType.SO2 AndAlso monmethod.MonitoringMethodCode = MethodCodeType.F23 Then Return True

            Case MonMethodCategory.SO2_any
                If monmethod.ParameterCode = MethodParameterCodeType.SO2 Then Return True

            ' Flow_CEM is decided by the parameter code: CO2, HI and NOX with CEM; SO2 with CEM or
            ' CEMF23; PMRH or PMRE with CEM. Any other parameter, such as NOXR or H2O, never
            ' matches here.
            Case MonMethodCategory.Flow_CEM
                Select Case monmethod.ParameterCode
                    Case MethodParameterCodeType.CO2, MethodParameterCodeType.HI, _
                            MethodParameterCodeType.NOX
                        If monmethod.MonitoringMethodCode = MethodCodeType.CEM Then Return True
                    Case MethodParameterCodeType.SO2
                        If monmethod.MonitoringMethodCode = MethodCodeType.CEM OrElse _
                                monmethod.MonitoringMethodCode = MethodCodeType.CEMF23 Then
                            Return True
                        End If
                    Case MethodParameterCodeType.PMRH, MethodParameterCodeType.PMRE
                        If monmethod.MonitoringMethodCode = MethodCodeType.CEM Then Return True
                End Select

            Case MonMethodCategory.CEMS
                ' Any parameter monitored by CEMS.
                If monmethod.MonitoringMethodCode = MethodCodeType.CEM OrElse monmethod.MonitoringMethodCode = MethodCodeType.CEMF23 Then Return True

            Case MonMethodCategory.MoistureCEM
                ' Hourly moisture from a monitor: a moisture sensor or wet and dry O2 analyzers.
                If monmethod.ParameterCode = MethodParameterCodeType.H2O AndAlso _
                        (monmethod.MonitoringMethodCode = MethodCodeType.MMS OrElse monmethod.MonitoringMethodCode = MethodCodeType.MWD) Then Return True

            ' The substitute-data categories look only at SubstituteDataCode or BypassApproachCode
            ' and accept any parameter code. The fuel-specific one is satisfied by FSP75, by
            ' FSP75C, or by a BYMAXFS bypass approach.
            Case MonMethodCategory.SubstData_NLBOP
                If monmethod.SubstituteDataCode = SubstituteDataCodeType.NLBOP Then Return True

            Case MonMethodCategory.SubstData_AnyFuelSpecific
                If monmethod.SubstituteDataCode = SubstituteDataCodeType.FSP75 OrElse _
                        monmethod.SubstituteDataCode = SubstituteDataCodeType.FSP75C OrElse _
                        monmethod.BypassApproachCode = BypassApproachCodeType.BYMAXFS Then Return True

            ' The bypass categories pair a parameter code with a bypass approach: NOXR for the MER
            ' pair, NOX for the NOx MPC pair and SO2 for the SO2 MPC pair. Each pair uses BYMAX,
            ' or BYMAXFS for its fuel-specific variant.
            Case MonMethodCategory.NOxBypassData_MER
                If monmethod.ParameterCode = MethodParameterCodeType.NOXR AndAlso _
                        monmethod.BypassApproachCode = BypassApproachCodeType.BYMAX Then Return True

            Case MonMethodCategory.NOxBypassData_MERFuelSpecific
                If monmethod.ParameterCode = MethodParameterCodeType.NOXR AndAlso _
                        monmethod.BypassApproachCode = BypassApproachCodeType.BYMAXFS Then Return True

            Case MonMethodCategory.NOxBypassData_MPC
                If monmethod.ParameterCode = MethodParameterCodeType.NOX AndAlso _
                        monmethod.BypassApproachCode = BypassApproachCodeType.BYMAX Then Return True

            Case MonMethodCategory.NOxBypassData_MPCFuelSpecific
                If monmethod.ParameterCode = MethodParameterCodeType.NOX AndAlso _
                        monmethod.BypassApproachCode = BypassApproachCodeType.BYMAXFS Then Return True

            Case MonMethodCategory.SO2BypassData_MPC
                If monmethod.ParameterCode = MethodParameterCodeType.SO2 AndAlso _
                        monmethod.BypassApproachCode = BypassApproachCodeType.BYMAX Then Return True

            Case MonMethodCategory.SO2BypassData_MPCFuelSpecific
                If monmethod.ParameterCode = MethodParameterCodeType.SO2 AndAlso _
                        monmethod.BypassApproachCode = BypassApproachCodeType.BYMAXFS Then Return True

            ' The MATS CEM categories need method CEM plus either code of the SO2 rate pair or the
            ' PM rate pair. MATS_Any drops the method test and accepts any of the four parameter
            ' codes.
            Case MonMethodCategory.MATS_SO2_CEM
                If monmethod.MonitoringMethodCode = MethodCodeType.CEM Then
                    If monmethod.ParameterCode = MethodParameterCodeType.SO2RE OrElse _
                            monmethod.ParameterCode = MethodParameterCodeType.SO2RH Then
                        Return True
                    End If
                End If

            Case MonMethodCategory.MATS_PM_CEM
                If monmethod.MonitoringMethodCode = MethodCodeType.CEM Then
                    If monmethod.ParameterCode = MethodParameterCodeType.PMRE OrElse _
                            monmethod.ParameterCode = MethodParameterCodeType.PMRH Then
                        Return True
                    End If
                End If

            Case MonMethodCategory.MATS_Any
                If monmethod.ParameterCode = MethodParameterCodeType.SO2RE OrElse _
                        monmethod.ParameterCode = MethodParameterCodeType.SO2RH OrElse _
                        monmethod.ParameterCode = MethodParameterCodeType.PMRE OrElse _
                        monmethod.ParameterCode = MethodParameterCodeType.PMRH Then
                    Return True
                End If

            ' Only SO2RE satisfies this category; SO2RH, PMRE and PMRH do not.
            Case MonMethodCategory.MATS_RequiresMW
                If monmethod.ParameterCode = MethodParameterCodeType.SO2RE Then Return True

            Case MonMethodCategory.LME
                ' A low mass emitter: any parameter by the LME method.
                If monmethod.MonitoringMethodCode = MethodCodeType.LME Then Return True

        End Select
        Return False
    End Function

    Public Shared Function IsOilMassFlowReported_(usp As IUnitStackPipe, oilFuelCode As String, beginTStamp As Date, endTStamp As Date) As Boolean
        'Copied to BreezeTracker Pipe
        '    Reports oil mass flow if any of the following is true:
        '       Monitoring system duration data for a Mass-based oil system (system type "OILM") is reported
        '           with a fuel code matching oilFuelCode and 
        '           a unique system ID AND a timestamp range within the range (beginTStamp, endTStamp).
        '       OR Monitoring system duration data for a Volume-based oil system
        '           (system type "OILV") is reported with a fuel code matching oilFuelCode and 
        '           a unique system ID AND a timestamp within the range (beginTStamp, endTStamp)
        '           AND Mon. Formula H (Formula Code D3) is used with a Timestamp range that
        '           includes any part of range (beginTStamp, endTStamp).
        '       OR unit has an Ignition Fuel Supplemental (IFS) record with a fuel code matching
        '           oilFuelCode and an Indicator Code of "I" with a Fuel-specific Effective and
        '           End date range that includes either beginTStamp or endTStamp (or both)
        '           AND Mon. Formula H (Formula Code D3) is used with a Timestamp range that includes
        '           any part of range (beginTStamp, endTStamp).

        If usp.IsMonitoringSystemDefined_(SystemTypeCodeType.OILM, oilFuelCode, beginTStamp, endTStamp) Then Return True
        ' The three routes are tried in order, and the first that holds returns True. The volume
        ' route needs both the OILV system for the fuel and a D3 formula overlapping the range;
        ' either alone is not enough.
        If usp.IsMonitoringSystemDefined_(SystemTypeCodeType.OILV, oilFuelCode, beginTStamp, endTStamp) AndAlso
                usp.IsFormulaDefined_(EquationCodeType.D3, beginTStamp, endTStamp) Then
            Return True
        End If
        ' The cast to UnitData is made only after IsUnit_ is True; other location kinds skip the
        ' ignition route and end with False.
        If usp.IsUnit_ Then
            Dim u As UnitData = CType(usp, UnitData)
            ' The ignition test samples only the two endpoints, so a fuel record that starts and
            ' ends strictly inside the range is not seen.
            If u.IsFuelForIgnitionOnly_(oilFuelCode, beginTStamp) OrElse
                    u.IsFuelForIgnitionOnly_(oilFuelCode, endTStamp) Then
                If usp.IsFormulaDefined_(EquationCodeType.D3, beginTStamp, endTStamp) Then Return True
            End If
        End If
        Return False
    End Function

    Public Shared Function IsComponentActive_(usp As IUnitStackPipe, _
            componentTypeCode As ComponentTypeCodeType, _
            beginTStamp As Date, endTStamp As Date, moistureBasis As BasisCodeType) As Boolean
        'Copied to BreezeTracker Pipe

        'Find all components of the given component type code and
        'the given moisture basis code (if dry, wet, or both basis codes specified);
        'for those that match, check all the monitoring
        'systems and the components for each. If there is at least one component and its
        'monitoring system(s) that were in use between beginTStamp and endTStamp, then
        'this component is considered active. Return True if there is
        'an active component of this type. If moistureBasis = none then don't filter by moisture,
        'otherwise basis code must match given moisturebasis code or must match basis B.
        For Each c As ComponentData In usp.ComponentData
            If c.ComponentTypeCode = componentTypeCode Then
                ' For example, a request for W accepts W and B components and passes over D
                ' components and components with basis none.
                If moistureBasis = BasisCodeType.none OrElse _
                        c.BasisCode = moistureBasis OrElse c.BasisCode = BasisCodeType.B Then
                    ' Each matching component is looked for among the links of every system
                    ' overlapping the range. The first link with the same CID whose own dates
                    ' overlap the range ends the search with True.
                    Dim CID As String = c.CID_
                    For Each monsys As MonitoringSystemData In usp.MonitoringSystemData
                        If monsys.BeginDateHour_ <= endTStamp AndAlso _
                            monsys.EndDateHour_ >= beginTStamp Then
                            For Each mscd As MonitoringSystemComponentData In monsys.MonitoringSystemComponentData
                                If mscd.CID_ = CID Then
                                    If mscd.BeginDateHour_ <= endTStamp AndAlso _
                                        mscd.EndDateHour_ >= beginTStamp Then
                                        Return True
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            End If
        Next
        Return False
    End Function

    Public Shared Function IsMonitoringSystemDefined_(usp As IUnitStackPipe, systemTypeCode As SystemTypeCodeType, fuelCode As String, beginTStamp As Date, endTStamp As Date) As Boolean
        'Copied to BreezeTracker Pipe

        'Monitoring system data is "defined" (active) if the system type matches systemTypeCode AND the fuel code
        'matches fuelCode AND it's dates overlap with beginTStamp-endTStamp range.
        For Each msysd As MonitoringSystemData In usp.MonitoringSystemData
            If msysd.SystemTypeCode = systemTypeCode AndAlso _
                    msysd.BeginDateHour_ <= endTStamp AndAlso _
                    msysd.EndDateHour_ >= beginTStamp Then
                ' When exactly one side has a fuel code, the codes cannot be compared: an error
                ' message is raised and the loop moves on to the next system instead of returning,
                ' so a later system may still match.
                If String.IsNullOrEmpty(fuelCode) Xor String.IsNullOrEmpty(msysd.FuelCode_) Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BXMP-0021", "Can't compare fuel codes.", New String() {"ms.FuelCode=" & msysd.FuelCode_, "fuelCode=" & fuelCode})
                ElseIf String.IsNullOrEmpty(fuelCode) AndAlso String.IsNullOrEmpty(msysd.FuelCode_) Then
                    Return True
                ElseIf fuelCode = msysd.FuelCode_ Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Looks for any AD or ADCALC method record active at tstamp. Each such record acts only as a
    ''' gate; the fuel then decides the answer through the location's primary systems.
    ''' </summary>
    Public Shared Function IsADUsedForFuel(usp As IUnitStackPipe, fuelCode As String, tstamp As Date) As Boolean
        'Copied to BreezeTracker Pipe

        For Each mmd As MonitoringMethodData In usp.MonitoringMethodData
            If mmd.MonitoringMethodCode = MethodCodeType.AD OrElse _
                    mmd.MonitoringMethodCode = MethodCodeType.ADCALC Then
                If tstamp >= mmd.BeginDateHour_ AndAlso tstamp <= mmd.EndDateHour_ Then
                    ' A fuel that FuelCodes classes as neither gas nor oil falls through both
                    ' branches and can only end with False.
                    If FuelCodes.IsGas(fuelCode) Then
                        'Could there be more than one monitoring system at a
                        'location that reports one kind of fuel? If so, would
                        'there be unusual cases in which AD is used with FA
                        'on one of them. I don't know of such an example
                        'at the current time. If we find such a case, then
                        'we must substitute for FindPrimaryMonSystem_
                        'a function that searches for ALL such monitoring
                        'systems, resulting in a list of them. Then check each
                        'one for both the final monitoring method (D or AD);
                        'if reported in a monitoring method as either D or AD,
                        'this fuel is allowed.
                        If usp.FindPrimaryMonSystem_(SystemTypeCodeType.GAS, tstamp, fuelCode) Is Nothing Then
                            ' With no primary GAS system for the fuel, the loop moves on; any
                            ' later AD record repeats the same system search with the same result.
                            Continue For
                        Else
                            Return True
                        End If

                    ElseIf FuelCodes.IsOil(fuelCode) Then
                        ' "Is Nothing = False" groups as (Is Nothing) = False, so each of these
                        ' lines returns True when a primary OILM or OILV system for the fuel
                        ' exists at tstamp. Ignition-only use of the oil is the third way to
                        ' qualify.
                        If usp.FindPrimaryMonSystem_(SystemTypeCodeType.OILM, tstamp, fuelCode) Is Nothing = False Then Return True
                        If usp.FindPrimaryMonSystem_(SystemTypeCodeType.OILV, tstamp, fuelCode) Is Nothing = False Then Return True
                        If IsFuelForIgnitionOnly(usp, fuelCode, tstamp) Then Return True
                    End If
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' True only when the location is a unit whose fuel record for fuelCode at tstamp carries
    ''' indicator code I. Any other location kind, or a missing fuel record, gives False.
    ''' </summary>
    Public Shared Function IsFuelForIgnitionOnly(usp As IUnitStackPipe, fuelCode As String, tstamp As Date) As Boolean
        'Copied to BreezeTracker Pipe

        If usp.IsUnit_ Then
            Dim ud As UnitData = CType(usp, UnitData)
            Dim ufd As UnitFuelData = ud.FindFuel_(fuelCode, tstamp)
            If ufd IsNot Nothing Then
                If ufd.IndicatorCode = IndicatorCodeType.I Then Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Builds a per-quarter array of fuel flow records for one fuel, deriving the quarter from any
    ''' date inside it. Every system with that fuel code whose dates overlap the quarter contributes
    ''' each of its fuel flow records that also overlaps, written over the record's own begin and
    ''' end hours.
    ''' </summary>
    Public Shared Function GetMonitoringSystemFuelFlowDataDPAForQuarter(usp As IUnitStackPipe, fuelCode As String, anyDateInQtr As Date) As DPA(Of MonitoringSystemFuelFlowData)
        Dim qtrBeginDate As Date = CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr)
        Dim qtrEndDate As Date = CalendarRoutines.GetLastDateTimeInQuarter(qtrBeginDate)
        Dim d As New DPA(Of MonitoringSystemFuelFlowData)("[BEM-0020]", qtrBeginDate)
        For Each sys As MonitoringSystemData In usp.MonitoringSystemData
            ' Systems without a fuel code are skipped before the comparison, so an empty fuelCode
            ' matches no system.
            If String.IsNullOrEmpty(sys.FuelCode_) Then Continue For
            If sys.FuelCode_ <> fuelCode Then Continue For
            If sys.BeginDateHour_ > qtrEndDate Then Continue For
            If sys.EndDateHour_ < qtrBeginDate Then Continue For
            For Each msfd As MonitoringSystemFuelFlowData In sys.MonitoringSystemFuelFlowData
                If msfd.BeginDateHour_ > qtrEndDate Then Continue For
                If msfd.EndDateHour_ < qtrBeginDate Then Continue For
                ' Records are written in system order, then record order; where two ranges cover
                ' the same hour, SetValues decides what the array keeps.
                d.SetValues(msfd.BeginDateHour_(), msfd.EndDateHour_(), msfd, False)
            Next
        Next
        Return d
    End Function

    ''' <summary>
    ''' Returns the first default whose parameter code matches, whose inclusive range holds tstamp
    ''' and whose fuel code text equals fuelCode. A purpose code or operating condition code passed
    ''' without a value matches any record.
    ''' </summary>
    Public Shared Function GetMonitoringDefault_(usp As IUnitStackPipe, tstamp As DateTime, parameterCode As DefaultParameterCodeType, fuelCode As String, purposeCode As DefaultPurposeCodeType?, operatingConditionCode As OperatingConditionCodeType?) As MonitoringDefaultData
        For Each md As MonitoringDefaultData In usp.MonitoringDefaultData
            If md.ParameterCode = parameterCode Then
                If tstamp >= md.BeginDateHour_ AndAlso tstamp <= md.EndDateHour_ Then
                    ' String.Equals is called on fuelCode itself, so fuelCode must not be Nothing.
                    ' The comparison is ordinal and case-sensitive against the enum member name
                    ' from ToString.
                    If fuelCode.Equals(md.FuelCode.ToString) Then
                        'fuelCode matches; does purposeCode?
                        If (Not purposeCode.HasValue) OrElse purposeCode.Equals(md.DefaultPurposeCode) Then
                            'purposeCodeType matches; does operatingConditionCode?
                            If (Not operatingConditionCode.HasValue) OrElse operatingConditionCode.Equals(md.OperatingConditionCode) Then
                                'operatingConditionCode matches
                                Return md
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a quarter-long array of defaults for one parameter and fuel, with optional purpose
    ''' and operating condition filters. When several records match, it chooses among them by
    ''' operating condition code.
    ''' </summary>
    Public Shared Function GetMonitoringDefaultDPAForQuarter_(usp As IUnitStackPipe, anyDateInQtr As DateTime, parameterCode As DefaultParameterCodeType, fuelCode As FuelCodeType, purposeCode As DefaultPurposeCodeType?, operatingConditionCode As OperatingConditionCodeType?) As DPA(Of MonitoringDefaultData)
        Dim qtrBeginDate As Date = CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr)
        Dim qtrEndDate As Date = CalendarRoutines.GetLastDateTimeInQuarter(qtrBeginDate)
        ' ctr counts the records written so far, and previousOpCondCode holds the operating
        ' condition of the last one written. Together they decide whether a later match is written
        ' as well.
        Dim ctr As Integer = 0
        Dim previousOpCondCode As OperatingConditionCodeType = OperatingConditionCodeType.novalue

        Dim dpa As New DPA(Of MonitoringDefaultData)("[BXMP-0014]", qtrBeginDate, Nothing)
        For Each md As MonitoringDefaultData In usp.MonitoringDefaultData
            If md.ParameterCode <> parameterCode Then Continue For
            If md.BeginDateHour_ > qtrEndDate OrElse md.EndDateHour_ < qtrBeginDate Then Continue For
            If md.FuelCode <> fuelCode Then Continue For
            'fuelCode matches; does purposeCode?
            If purposeCode.HasValue Then
                If Not purposeCode.Equals(md.DefaultPurposeCode) Then Continue For
                'purposeCodeType matches
            End If
            'purposeCodeType matches; does operatingConditionCode?
            If operatingConditionCode.HasValue Then
                If Not operatingConditionCode.Equals(md.OperatingConditionCode) Then Continue For
                'operatingConditionCode matches
            End If
            Dim foundABetter As Boolean = False
            If ctr = 0 Then
                foundABetter = True
            ElseIf Not operatingConditionCode.HasValue AndAlso md.OperatingConditionCode = OperatingConditionCodeType.C AndAlso Not previousOpCondCode = OperatingConditionCodeType.U AndAlso Not previousOpCondCode = OperatingConditionCodeType.A Then
                foundABetter = True
            ElseIf md.OperatingConditionCode <> OperatingConditionCodeType.C AndAlso previousOpCondCode = OperatingConditionCodeType.C Then
                foundABetter = True
            End If
            If foundABetter Then
                ' Each accepted record is written over its own date range, in list order.
                dpa.SetValues(md.BeginDateHour_, md.EndDateHour_, md, False)
                ctr += 1
                previousOpCondCode = md.OperatingConditionCode
            End If
        Next
        Return dpa
    End Function

    ''' <summary>
    ''' Reports whether any default of the parameter and fuel overlaps the range, with purpose or
    ''' operating condition codes that have no value acting as wildcards. Unlike the
    ''' single-timestamp lookup, it compares fuel codes as FuelCodeType values, not as text.
    ''' </summary>
    Public Shared Function IsMonitoringDefaultDefined_(usp As IUnitStackPipe, parameterCode As DefaultParameterCodeType, fuelCode As FuelCodeType, purposeCode As DefaultPurposeCodeType?, operatingConditionCode As OperatingConditionCodeType?, beginTStamp As DateTime, endTStamp As DateTime) As Boolean
        For Each md As MonitoringDefaultData In usp.MonitoringDefaultData
            If md.ParameterCode = parameterCode Then
                If md.BeginDateHour_ <= endTStamp AndAlso _
                        md.EndDateHour_ >= beginTStamp Then
                    If fuelCode.Equals(md.FuelCode) Then
                        'fuelCode matches; does purposeCode?
                        If (Not purposeCode.HasValue) OrElse purposeCode.Equals(md.DefaultPurposeCode) Then
                            'purposeCodeType matches; does operatingConditionCode?
                            If (Not operatingConditionCode.HasValue) OrElse operatingConditionCode.Equals(md.OperatingConditionCode) Then
                                'operatingConditionCode matches
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Maps a component type to its span component type and defers to the span-type overload.
    ''' Unlike FindSpans_, it does not map DP: DP and any other unmapped type raise an error message
    ''' and yield a new array for the quarter with nothing written into it.
    ''' </summary>
    Public Shared Function GetMonitoringSpanDPAForQuarter_(usp As IUnitStackPipe, anyDateInQtr As DateTime, componentType As ComponentTypeCodeType, scaleCode As SpanScaleCodeType) As DPA(Of MonitoringSpanData)
        Dim qtrBeginDate As Date = CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr)
        Dim qtrEndDate As Date = CalendarRoutines.GetLastDateTimeInQuarter(qtrBeginDate)
        Dim spanCompTypCode As SpanComponentTypeCodeType
        Select Case componentType
            Case ComponentTypeCodeType.NOX : spanCompTypCode = SpanComponentTypeCodeType.NOX
            Case ComponentTypeCodeType.O2 : spanCompTypCode = SpanComponentTypeCodeType.O2
            Case ComponentTypeCodeType.CO2 : spanCompTypCode = SpanComponentTypeCodeType.CO2
            Case ComponentTypeCodeType.SO2 : spanCompTypCode = SpanComponentTypeCodeType.SO2
            Case ComponentTypeCodeType.FLOW : spanCompTypCode = SpanComponentTypeCodeType.FLOW
            Case Else
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BXMP-0017", "Invalid component type code; can't find monitoring span data.", New String() {"ComponentType=" & componentType.ToString})
                Return New DPA(Of MonitoringSpanData)("[BXMP-0018]", qtrBeginDate)
        End Select
        Return GetMonitoringSpanDPAForQuarter_(usp, anyDateInQtr, spanCompTypCode, scaleCode)
    End Function

    ''' <summary>
    ''' Collects spans of the span type and scale that overlap the quarter and writes each one over
    ''' its own begin and end hours, in list order.
    ''' </summary>
    Public Shared Function GetMonitoringSpanDPAForQuarter_(usp As IUnitStackPipe, anyDateInQtr As DateTime, parameterCode As SpanComponentTypeCodeType, scaleCode As SpanScaleCodeType) As DPA(Of MonitoringSpanData)
        Dim qtrBeginDate As Date = CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr)
        Dim qtrEndDate As Date = CalendarRoutines.GetLastDateTimeInQuarter(qtrBeginDate)
        Dim dpa As New DPA(Of MonitoringSpanData)("[BXMP-0015]", qtrBeginDate)
        For Each ms As MonitoringSpanData In usp.MonitoringSpanData
            If ms.ComponentTypeCode <> parameterCode Then Continue For
            'Until Flow spans are reported by qtr, we must accept all flow spans regardless of scale code:
            If ms.SpanScaleCode <> scaleCode AndAlso ms.ComponentTypeCode <> SpanComponentTypeCodeType.FLOW Then Continue For
            If ms.BeginDateHour_ > qtrEndDate Then Continue For
            If ms.EndDateHour_ < qtrBeginDate Then Continue For
            dpa.SetValues(ms.BeginDateHour_(), ms.EndDateHour_(), ms, False)
        Next
        Return dpa
    End Function

    ''' <summary>
    ''' Truncates tstamp to the start of its hour, so 10:45:30 becomes 10:00:00. Returns the first
    ''' load record that begins at or before that hour and either is open-ended (EndDateHour_ equal
    ''' to DateTime.MaxValue) or ends at or after it.
    ''' </summary>
    Public Shared Function FindMonitorLoad_(usp As IUnitStackPipe, tstamp As DateTime) As MonitoringLoadData
        For Each m As MonitoringLoadData In usp.MonitoringLoadData
            Dim h As New DateTime(tstamp.Year, tstamp.Month, tstamp.Day, tstamp.Hour, 0, 0)
            If m.BeginDateHour_ <= h Then
                If m.EndDateHour_ = DateTime.MaxValue OrElse m.EndDateHour_ >= h Then Return m
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes every load record overlapping the quarter over its own dates, with no further filter.
    ''' </summary>
    Public Shared Function GetMonitoringLoadDPAForQuarter_(usp As IUnitStackPipe, anyDateInQtr As DateTime) As DPA(Of MonitoringLoadData)
        Dim qtrBeginDate As Date = CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr)
        Dim qtrEndDate As Date = CalendarRoutines.GetLastDateTimeInQuarter(qtrBeginDate)
        Dim dpa As New DPA(Of MonitoringLoadData)("[BXMP-0016]", qtrBeginDate)
        For Each ml As MonitoringLoadData In usp.MonitoringLoadData
            If ml.BeginDateHour_ > qtrEndDate Then Continue For
            If ml.EndDateHour_ < qtrBeginDate Then Continue For
            dpa.SetValues(ml.BeginDateHour_(), ml.EndDateHour_(), ml, False)
        Next
        Return dpa
    End Function

    ''' <summary>
    ''' Reports whether any system of monSysType overlapping the quarter has a link, also
    ''' overlapping the quarter, to a component of componentType. monSysFilter none takes all
    ''' designations, DisallowPB drops PB systems, and AllowOnlyPB keeps only PB systems.
    ''' </summary>
    Public Shared Function DoesMonSystemTypeUseComponentType_(usp As IUnitStackPipe, anyDateInQtr As DateTime, monSysType As SystemTypeCodeType, monSysFilter As MonSysFilter, componentType As ComponentTypeCodeType, componentBasis As BasisCodeType?) As Boolean
        Dim qtrBeginDate As Date = CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr)
        Dim qtrEndDate As Date = CalendarRoutines.GetLastDateTimeInQuarter(qtrBeginDate)
        For Each ms As MonitoringSystemData In usp.MonitoringSystemData
            If ms.SystemTypeCode <> monSysType Then Continue For
            If ms.BeginDateHour_ > qtrEndDate Then Continue For
            If ms.EndDateHour_ < qtrBeginDate Then Continue For
            If Not (monSysFilter = MonSysFilter.none OrElse _
                    (monSysFilter = MonSysFilter.DisallowPB AndAlso ms.SystemDesignationCode <> SystemDesignationCodeType.PB) OrElse _
                    (monSysFilter = MonSysFilter.AllowOnlyPB AndAlso ms.SystemDesignationCode = SystemDesignationCodeType.PB)) Then Continue For
            For Each msc As MonitoringSystemComponentData In ms.MonitoringSystemComponentData
                If msc.BeginDateHour_ > qtrEndDate Then Continue For
                If msc.EndDateHour_ < qtrBeginDate Then Continue For
                Dim comp As ComponentData = usp.FindComponent_(msc.CID_)
                If comp Is Nothing Then Continue For
                If comp.ComponentTypeCode <> componentType Then Continue For
                ' A componentBasis without a value accepts any basis. Otherwise the component's
                ' basis must equal it or be B, so a D request also accepts a B component.
                If Not componentBasis.HasValue Then Return True
                If componentBasis.Value = comp.BasisCode OrElse comp.BasisCode = BasisCodeType.B Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Lists the distinct fuel codes, as enum names, of the defaults for a parameter, with optional
    ''' purpose and operating condition filters and no date filter. The order is first appearance,
    ''' and no match yields an empty list rather than Nothing.
    ''' </summary>
    Public Shared Function GetFuelsInMonitoringDefaultData_(usp As IUnitStackPipe, parameterCode As DefaultParameterCodeType, purposeCode As DefaultPurposeCodeType?, opConditionCode As OperatingConditionCodeType?) As List(Of String)
        Dim lst As New List(Of String)
        For Each md As MonitoringDefaultData In usp.MonitoringDefaultData
            If md.ParameterCode <> parameterCode Then Continue For
            If purposeCode.HasValue Then
                If purposeCode.Value <> md.DefaultPurposeCode Then Continue For
            End If
            If opConditionCode.HasValue Then
                If opConditionCode.Value <> md.OperatingConditionCode Then Continue For
            End If
            If Not lst.Contains(md.FuelCode.ToString) Then
                lst.Add(md.FuelCode.ToString)
            End If
        Next
        Return lst
    End Function

    ''' <summary>
    ''' Same as above, but keeps only defaults whose inclusive range holds tstamp.
    ''' </summary>
    Public Shared Function GetFuelsInMonitoringDefaultData_(usp As IUnitStackPipe, tstamp As DateTime, parameterCode As DefaultParameterCodeType, purposeCode As DefaultPurposeCodeType?, opConditionCode As OperatingConditionCodeType?) As List(Of String)
        Dim lst As New List(Of String)
        For Each md As MonitoringDefaultData In usp.MonitoringDefaultData
            If md.ParameterCode <> parameterCode Then Continue For
            If purposeCode.HasValue Then
                If purposeCode.Value <> md.DefaultPurposeCode Then Continue For
            End If
            If opConditionCode.HasValue Then
                If opConditionCode.Value <> md.OperatingConditionCode Then Continue For
            End If
            If tstamp < md.BeginDateHour_ OrElse tstamp > md.EndDateHour_ Then Continue For
            If Not lst.Contains(md.FuelCode.ToString) Then
                lst.Add(md.FuelCode.ToString)
            End If
        Next
        Return lst
    End Function

    ''' <summary>
    ''' Same again in range form: a default counts when its dates overlap beginTStamp to endTStamp.
    ''' </summary>
    Public Shared Function GetFuelsInMonitoringDefaultData_(usp As IUnitStackPipe, beginTStamp As DateTime, endTStamp As DateTime, parameterCode As DefaultParameterCodeType, purposeCode As DefaultPurposeCodeType?, opConditionCode As OperatingConditionCodeType?) As List(Of String)
        Dim lst As New List(Of String)
        For Each md As MonitoringDefaultData In usp.MonitoringDefaultData
            If md.ParameterCode <> parameterCode Then Continue For
            If purposeCode.HasValue Then
                If purposeCode.Value <> md.DefaultPurposeCode Then Continue For
            End If
            If opConditionCode.HasValue Then
                If opConditionCode.Value <> md.OperatingConditionCode Then Continue For
            End If
            If md.BeginDateHour_ > endTStamp OrElse md.EndDateHour_ < beginTStamp Then Continue For
            If Not lst.Contains(md.FuelCode.ToString) Then
                lst.Add(md.FuelCode.ToString)
            End If
        Next
        Return lst
    End Function

    ''' <summary>
    ''' True when some default with purpose MD overlaps the range and its fuel code is one of the
    ''' nine codes listed in the Select; defaults for other fuels are passed over.
    ''' </summary>
    Public Shared Function IsNonGasOilFuelMissingDataDefaultDefined_(usp As IUnitStackPipe, beginTStamp As DateTime, endTStamp As DateTime) As Boolean
        For Each md As MonitoringDefaultData In usp.MonitoringDefaultData
            If md.DefaultPurposeCode <> DefaultPurposeCodeType.MD Then Continue For
            If md.BeginDateHour_ > endTStamp OrElse md.EndDateHour_ < beginTStamp Then Continue For
            Select Case md.FuelCode
                Case FuelCodeType.C, FuelCodeType.CRF, FuelCodeType.OSF, FuelCodeType.PRS, _
                        FuelCodeType.PTC, FuelCodeType.R, FuelCodeType.TDF, FuelCodeType.W, _
                        FuelCodeType.WL
                    Return True
            End Select
        Next
        Return False
    End Function


End Class
