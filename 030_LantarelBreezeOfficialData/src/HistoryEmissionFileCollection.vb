Imports Lantarel.Common.General

Namespace Lantarel.Breeze.OfficialData

    ''' <summary>
    ''' Emission files keyed by facility, unit/stack/pipe IDs and quarter, in ordinal key order.
    ''' </summary>
    Public Class HistoryEmissionFileCollection
        Inherits SortedList(Of String, HistoryEmissionFile)

        ''' <summary>
        ''' Builds "hf.&lt;ORIS padded to six digits&gt;.&lt;IDs upper-cased and trimmed&gt;.&lt;year&gt;Q&lt;quarter&gt;",
        ''' so any date in the same quarter yields the same key.
        ''' </summary>
        Public Shared Function AssembleKey(ByVal oris As Integer, ByVal uspIDs As String, ByVal anyDateInQuarter As Date) As String
            Return String.Format("hf.{0:000000}.{1}.{2}Q{3}", oris, uspIDs.ToUpper.Trim, anyDateInQuarter.Year, CalendarRoutines.GetQuarterNumber(anyDateInQuarter))
        End Function

        ''' <summary>
        ''' The file for the ID and quarter, or Nothing.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal oris As Integer, ByVal uspID As String, ByVal anyDateInQuarter As Date) As HistoryEmissionFile
            Get
                Return ItemOrNothing(oris, uspID, anyDateInQuarter)
            End Get
        End Property

        ''' <summary>
        ''' The file whose key matches; else the first file, in key order, of the same facility and
        ''' quarter that lists the ID; else Nothing.
        ''' </summary>
        Public ReadOnly Property ItemOrNothing(ByVal oris As Integer, ByVal uspID As String, ByVal anyDateInQuarter As Date) As HistoryEmissionFile
            Get
                Dim found As HistoryEmissionFile = Nothing
                If TryGetValue(AssembleKey(oris, uspID, anyDateInQuarter), found) Then Return found

                Dim firstDateInQuarter As Date = CalendarRoutines.GetFirstDateInQuarter(anyDateInQuarter)
                For Each hef As HistoryEmissionFile In Values
                    If hef.ORIS = oris AndAlso hef.FirstDateInQuarter = firstDateInQuarter AndAlso hef.ContainsUSPID(uspID) Then Return hef
                Next
                Return Nothing
            End Get
        End Property

    End Class

End Namespace
