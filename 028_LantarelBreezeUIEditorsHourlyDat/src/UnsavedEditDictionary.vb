#Region "Option Statements"

Option Explicit On
Option Strict On
Option Infer On

#End Region ' Option Statements

#Region "Imports statements"

Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General

#End Region ' Imports statements

Namespace Lantarel.Breeze.UI.Editors.HourlyData

    ''' <summary>
    ''' Contains all the unsaved edits made by the user for this HourlyEditor.
    ''' </summary>
    ''' <remarks>'
    ''' This makes things really easy to keep track of all unsaved edits.
    ''' </remarks>
    Friend Class UnsavedEditDictionary
        Inherits DictionaryBase

#Region "Private members"

        ''' <summary>
        ''' Edit count at which SaveAll starts showing a progress window.
        ''' </summary>
        Private Const cMinCountToShowProgressWindow_SaveEdits As Integer = 50

        Private ReadOnly mDI As DIWrapper
        Private ReadOnly mCanSaveChanges As Boolean

#End Region ' Private members

#Region "Public methods"

        Friend Sub New(di As DIWrapper, Optional canSaveChanges As Boolean = True)
            mDI = di
            mCanSaveChanges = canSaveChanges
        End Sub


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Returns an enumerator, which the TermiteGrid requires for some of it's
        ''' internal processes.  Implementing this function solves many problems with our grid.
        ''' </summary>
        ''' <returns>IEnumerator object</returns>
        ''' <remarks>
        ''' Note: it's still a little unknow about what the best thing to return is,
        ''' some shadow grid process will use this to determine which cells are edited,
        ''' but since we assume nothing will be in this dictionary when the data finish
        ''' loading(incase the grid was re-loaded during editing and the data re-fetched)
        ''' we just return dictionary enumerator.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Function GetEnumerator() As IEnumerator
            ' For Each on this class yields UnsavedEdit objects rather than DictionaryEntry pairs.
            Return Me.Dictionary.Values.GetEnumerator
        End Function

        ''' <summary>
        ''' Adds the specified item to this dictionary.
        ''' </summary>
        ''' <param name="ue">The unsaved edit to add.</param>
        ''' <remarks>
        ''' </remarks>
        <DebuggerStepThrough()>
        Sub Add(ue As UnsavedEdit)
            ' Adding a key that is already present throws ArgumentException, which is why
            ' AddEditedValue and AddEditedMC look up first.
            Me.Dictionary.Add(ue.Key, ue)
        End Sub

        ''' <summary>
        ''' If an item with the key PID and TStamp exists in this dictionary, its value will
        ''' be set to the given new value.  If the item does not exist, it will be created and
        ''' its value will be set to newValue.
        ''' </summary>
        ''' <param name="pid">The PID.</param>
        ''' <param name="tstamp">The TStamp.</param>
        ''' <param name="newValue">The new value to assign the item.</param>
        ''' <remarks>
        ''' We only allow one unsaved value and one unsaved MC per data point.
        ''' </remarks>
        Sub AddEditedValue(pid As Integer, tstamp As Date, newValue As Object)

            ' Looking up first keeps one value entry per PID and hour. A repeated edit overwrites
            ' NewValue, whereas a second Add with the same key would throw.
            Dim ue = ItemOrNothing(pid, tstamp, True)
            If ue Is Nothing Then
                ue = New UnsavedEdit(pid, tstamp, True)
                Add(ue)
            End If

            ue.NewValue = newValue

        End Sub

        ''' <summary>
        ''' If an item with the key PID and TStamp exists in this dictionary, its MC will
        ''' be set to the given new MC.  If the item does not exist, it will be created and
        ''' its MC will be set to newMC.
        ''' </summary>
        ''' <param name="pid">The PID.</param>
        ''' <param name="tstamp">The TStamp.</param>
        ''' <param name="newMC">The new monitoring code.</param>
        ''' <remarks>
        ''' We only allow one unsaved value and one unsaved MC per data point.
        ''' </remarks>
        Sub AddEditedMC(pid As Integer, tstamp As Date, newMC As MCFunctions.MCEnum)

            ' MC edits are keyed apart from value edits for the same hour, so one data point can
            ' hold both.
            Dim ue = ItemOrNothing(pid, tstamp, False)
            If ue Is Nothing Then
                ue = New UnsavedEdit(pid, tstamp, False)
                Add(ue)
            End If

            ' The MC is held as an Integer, and readers cast it back to MCEnum.
            ue.NewValue = CType(newMC, Integer)

        End Sub

        ''' <summary>
        ''' Determines whether this unsaved edit dictionary has an unsaved edit with the
        ''' given key.
        ''' </summary>
        ''' <param name="key">The key.</param>
        ''' <returns>true if the key exists; false if not.</returns>
        ''' <remarks></remarks>
        <DebuggerStepThrough()>
        Function Contains(key As String) As Boolean
            Return Me.Dictionary.Contains(key)
        End Function

        ''' <summary>
        ''' Sets or gets the item in this dictionary with the given key.
        ''' </summary>
        ''' <param name="key">The key.</param>
        ''' <value>For settings... the new item with that key.</value>
        ''' <returns>The item with the given key.</returns>
        ''' <remarks></remarks>
        Default ReadOnly Property Item(key As String) As UnsavedEdit
            Get
                Try
                    If Not Me.Dictionary.Contains(key) Then Throw New ArgumentOutOfRangeException("key")
                    Return CType(Me.Dictionary(key), UnsavedEdit)
                Catch ex As ArgumentOutOfRangeException
                    Throw New Exception(String.Format(
                        "No item with key='{0}' exists in the dictionary. [BUIHR-0018]", key), ex)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Gets the item with the given PID and TStamp, or returns Nothing if there is
        ''' no such item.
        ''' </summary>
        ''' <param name="pid">The pid.</param>
        ''' <param name="tstamp">The tstamp.</param>
        ''' <param name="isValue">If true, searches for a value.  Otherwise, searches for an MC.</param>
        ''' <returns>The item or Nothing.</returns>
        ''' <remarks></remarks>
        ReadOnly Property ItemOrNothing(pid As Integer, tstamp As Date, isValue As Boolean) As UnsavedEdit
            <DebuggerStepThrough()>
            Get
                Dim key = UnsavedEdit.AssembleKey(pid, tstamp, isValue)
                ' Any lookup failure becomes Nothing, which callers read as no unsaved edit.
                Try
                    Return CType(Me.Dictionary(key), UnsavedEdit)
                Catch
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Gets the item with the given key, or returns Nothing if there is
        ''' no such item.
        ''' </summary>
        ''' <param name="key">The key.</param>
        ''' <returns>The item or Nothing.</returns>
        ''' <remarks></remarks>
        ReadOnly Property ItemOrNothing(key As String) As UnsavedEdit
            <DebuggerStepThrough()>
            Get
                Try
                    Return CType(Me.Dictionary(key), UnsavedEdit)
                Catch
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Removes the item with the given key from this dictionary.
        ''' </summary>
        ''' <param name="key">The key.</param>
        ''' <remarks></remarks>
        Sub Remove(key As String)
            ' Removing a key that is not present does nothing.
            Me.Dictionary.Remove(key)
        End Sub

        ''' <summary>
        ''' Gets all the keys in this dictionary.
        ''' </summary>
        ''' <value>The keys.</value>
        ''' <remarks></remarks>
        ReadOnly Property Keys As System.Collections.ICollection
            Get
                Return Me.Dictionary.Keys
            End Get
        End Property

        Sub SaveAll(owner As Form)

            ' When saving is disabled, nothing is written and the edits stay in the dictionary.
            If Not mCanSaveChanges Then
                RaiseMessage(SeverityLevel.Error, "BUIHR-0019", "Can't save changes on this UnsavedEditDictionary.")
                Return
            End If

            Dim pw As ProgressWindow = Nothing
            ' The progress window appears only for 50 or more edits. Each group adds its size to
            ' the window, so it ends at the total count.
            If Me.Dictionary.Count >= cMinCountToShowProgressWindow_SaveEdits Then
                pw = ProgressWindow.ShowNewProgressWindow(owner, Me.Dictionary.Count,
                                                          "Saving changes...")
            End If

            Dim pidToUEs As Hashtable = GetUEsOrganizedByPID()

            For Each col As Collection In pidToUEs.Values
                ' Groups of fewer than 20 edits are written one call per edit. Larger groups go
                ' through one DPA covering every hour from the first edit to the last, so a first
                ' edit at 00:00 and a last edit 239 hours later give a 240-slot DPA.
                If col.Count < 20 Then
                    Me.SaveUnsavedEditsIndividually(col)
                Else
                    Me.SaveUnsavedEditsUsingDPA(col)
                End If

                If pw IsNot Nothing Then
                    pw.Value += col.Count
                End If

            Next

            ' Each written edit has been removed from the dictionary; the failed ones stay here as
            ' unsaved edits, so a later save writes them again.
            ProgressWindow.HideProgressWindow(pw)

        End Sub

        Private Sub SaveUnsavedEditsIndividually(col As Collection)

            For Each ue As UnsavedEdit In col
                Dim ok As Boolean = False
                ' NewValue must not be Nothing here, because GetType on Nothing throws.
                Dim t As Type = ue.NewValue.GetType
                ' A value of any type other than these four leaves ok False and is reported as a
                ' failed write.
                If ue.IsValue Then
                    If t Is GetType(TermiteDecimal) Then
                        ok = mDI.Param_WriteValue_TermiteDecimal(ue.PID, ue.TStamp, CType(ue.NewValue, TermiteDecimal))
                    ElseIf t Is GetType(Double) Then
                        ok = mDI.Param_WriteValue_Double(ue.PID, ue.TStamp, CDbl(ue.NewValue))
                    ElseIf t Is GetType(Integer) Then
                        ok = mDI.Param_WriteValue_Integer(ue.PID, ue.TStamp, CInt(ue.NewValue))
                    ElseIf t Is GetType(String) Then
                        ok = mDI.Param_WriteValue_String(ue.PID, ue.TStamp, CType(ue.NewValue, String))
                    End If
                Else
                    ok = mDI.Param_WriteMC(ue.PID, ue.TStamp, CType(ue.NewValue, MCFunctions.MCEnum))
                End If

                If Not ok Then
                    RaiseMessage(SeverityLevel.Error, "BUIHR-0021",
                                 "Failed while writing unsaved edit to CeDAR database.")
                Else
                    Me.Dictionary.Remove(ue.Key)
                End If

            Next

        End Sub

        Private Sub SaveUnsavedEditsUsingDPA(col As Collection)

            ' First we assemble the start and end timestamp of the data in this collection.
            Dim start As UnsavedEdit = Nothing
            Dim [end] As UnsavedEdit = Nothing
            Dim anyisMC = False
            Dim anyValueIsString = False
            ' col always holds at least 20 edits here, so start and end are set once this loop
            ' ends.
            For Each ue As UnsavedEdit In col
                If start Is Nothing Then
                    start = ue
                    [end] = ue
                Else
                    If ue.TStamp < start.TStamp Then start = ue
                    If ue.TStamp > [end].TStamp Then [end] = ue
                End If

                If ue.IsMC Then
                    anyisMC = True
                End If

                If ue.IsValue AndAlso (TypeOf ue.NewValue Is String OrElse Not IsNumeric(ue.NewValue)) Then
                    anyValueIsString = True
                End If
            Next

            ' Next we compute the number of hours covered by the data in this collection.
            Dim count As Integer = CInt(DateDiff(DateInterval.Hour, start.TStamp, [end].TStamp) + 1)

            ' Now we create a DPA for the unsaved data.
            Dim dpa As IDPA = Nothing
            ' The storage type is the string one when any value edit holds a string or non-numeric
            ' value; MC edits do not decide it. Count spans the earliest
            ' to the latest edit inclusive, including hours without edits: edits at 01:00 and
            ' 06:00 give 6 slots.
            If anyValueIsString Then
                If anyisMC Then
                    dpa = New DPA(Of TermiteStringMC)(
                        "[BUIHR-0043]", start.TStamp, count,
                        New TimeInterval(1, DateInterval.Hour), PIDToStr(start.PID))
                Else
                    dpa = New DPA(Of String)(
                        "[BUIHR-0014]", start.TStamp, count,
                        New TimeInterval(1, DateInterval.Hour), PIDToStr(start.PID))
                End If
            Else
                dpa = New DPANumeric(Of TermiteDecimalMC)(
                    "[BUIHR-0013]", start.TStamp, count,
                    New TimeInterval(1, DateInterval.Hour), PIDToStr(start.PID))
            End If

            Dim flags = New DPA(Of Integer)(
                "[BUIHR-0015]", start.TStamp, count,
                New TimeInterval(1, DateInterval.Hour), PIDToStr(start.PID) & " write flags")
            ' Every slot starts at 0, so hours with no edit carry neither the ValueEdit nor the
            ' MCEdit bit.
            CType(flags, DPACyclicBase(Of Integer)).SetAllValues(0, False)

            For Each ue As UnsavedEdit In col
                ' flags shares the DPA's start, count and interval, so the same index addresses
                ' the same hour in both.
                Dim i = dpa.IndexForTimestamp(ue.TStamp)
                Dim currentFlags = CType(flags.GetValue(i), DIWrapper.WriteFlagsEnum)

                If ue.IsValue Then
                    ' Edits come out of the hashtable in no set order, so an MC edit for this hour
                    ' may already be in the DPA. It is read before SetValue and written back after
                    ' it, so the MC edit is kept whatever SetValue does to it.
                    Dim hasMC = (currentFlags And DIWrapper.WriteFlagsEnum.MCEdit) <> 0
                    Dim mc As MCFunctions.MCEnum
                    If hasMC Then
                        mc = dpa.GetMC(i)
                    End If
                    dpa.SetValue(i, ue.NewValue)
                    currentFlags = currentFlags Or DIWrapper.WriteFlagsEnum.ValueEdit
                    If hasMC Then
                        dpa.SetMC(i, mc)
                    End If
                Else
                    dpa.SetMC(i, CType(ue.NewValue, MCFunctions.MCEnum))
                    ' A value edit and an MC edit for the same hour land in one slot, and their
                    ' bits are ORed together.
                    currentFlags = currentFlags Or DIWrapper.WriteFlagsEnum.MCEdit
                End If

                flags.SetValue(i, CType(currentFlags, Integer))

            Next

            ' All edits for the PID are written in one call, so a failure is reported once for the
            ' whole group, and the whole group stays unsaved.
            If Not mDI.Param_WriteValues(start.PID, dpa, flags) Then
                RaiseMessage(SeverityLevel.Error, "BUIHR-0016",
                             "Failed while writing unsaved edits to CeDAR database.")
            Else
                For Each ue As UnsavedEdit In col
                    Me.Dictionary.Remove(ue.Key)
                Next
            End If

        End Sub

        Private Function GetUEsOrganizedByPID() As Hashtable
            Dim pidToUEs As New Hashtable()
            For Each ue As UnsavedEdit In Me.Dictionary.Values
                ' Edits are grouped under a string key built from the PID. Within a group they
                ' keep the dictionary's enumeration order, not time order.
                Dim key As String = "K" & PIDToShortStr(ue.PID)
                Dim col = CType(pidToUEs(key), Collection)
                ' The Hashtable indexer returns Nothing for a missing key, so the first edit for a
                ' PID creates its group.
                If col Is Nothing Then
                    col = New Collection
                    pidToUEs.Add(key, col)
                End If
                col.Add(ue)
            Next
            Return pidToUEs
        End Function

        ''' <summary>
        ''' Returns the value and MC at the given PID and TStamp, respecting unsaved edits.
        ''' </summary>
        ''' <param name="pid">The PID.</param>
        ''' <param name="tstamp">The TStamp.</param>
        ''' <param name="value">The value returned by reference.</param>
        ''' <param name="mc">The monitoring code returned by reference.</param>
        ''' <param name="valueHasChanged">(optional).  If true, value is not given a meaningful assignment.  False by default.</param>
        ''' <param name="mcHasChanged">(optional).  If true, mc is not given a meaningful assignment.  False by default.</param>
        Sub GetVMC(pid As Integer, tstamp As Date,
                   ByRef value As String, ByRef mc As MCFunctions.MCEnum,
                   Optional ByRef valueHasChanged As Boolean = False,
                   Optional ByRef mcHasChanged As Boolean = False)

            value = Nothing
            mc = Nothing

            ' The flags are reset because callers may pass variables still holding an earlier
            ' result.
            valueHasChanged = False
            mcHasChanged = False

            Dim ueV = ItemOrNothing(pid, tstamp, True)
            If ueV IsNot Nothing Then
                value = CType(ueV.NewValue, String)
                valueHasChanged = True
            End If

            Dim ueMC = ItemOrNothing(pid, tstamp, False)
            If ueMC IsNot Nothing Then
                mc = CType(ueMC.NewValue, MCFunctions.MCEnum)
                mcHasChanged = True
            End If

            ' The database is read only when the value or the MC lacks an unsaved edit, and then
            ' only for the single hour at index 0.
            If Not valueHasChanged OrElse Not mcHasChanged Then

                Dim dpa = mDI.Param_GetDPA_StringMC(pid, tstamp, 1,
                                                    New TimeInterval(1, DateInterval.Hour))
                If Not valueHasChanged Then
                    value = dpa.GetValue(0).Value
                End If

                If Not mcHasChanged Then
                    mc = dpa.GetMC(0)
                End If

            End If

        End Sub

#End Region ' Public methods

    End Class

End Namespace
