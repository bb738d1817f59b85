Namespace Lantarel.Breeze.DataImport

   ''' <summary>
   '''Used in CEDS and ARP data import. Do not add UI code.
   ''' </summary>
   Public Class BreezeHourlyConfigDictionary
      Inherits SortedList(Of String, BreezeHourlyConfigRecord)
      Implements ICloneable

      ''' <summary>
      ''' This property returns the total of all count flags for that particulare unit and specific group and fuel type.
      ''' </summary>
      ''' <remarks>
      ''' The users cannot mix single monitors and monitor systems of the same parameter type.
      ''' </remarks>
      Friend ReadOnly Property GroupRecordCount(ByVal oris As Integer, ByVal uspID As String, ByVal group As BreezeHourlyParameterGroupEnum, Optional ByVal fuelType As String = Nothing) As Integer
         Get
            Dim total As Integer
            ' A missing fuel type matches only records whose FuelType is the empty string. The
            ' comparison is case-sensitive.
            If fuelType Is Nothing Then fuelType = ""
            ' This is a linear scan over every record, since the key order does not group records
            ' by parameter group.
            For Each rec As BreezeHourlyConfigRecord In MyBase.Values
               If rec.ORIS = oris AndAlso rec.UnitStackPipeID = uspID AndAlso _
               rec.ParameterGroup = group AndAlso String.Compare(fuelType, rec.FuelType) = 0 Then total += 1
            Next
            Return total
         End Get
      End Property

      Public ReadOnly Property Item(ByVal index As Integer) As BreezeHourlyConfigRecord
         Get
            ' The index follows the sorted key order, not the order in which records were added.
            Return MyBase.Values(index)
         End Get
      End Property

      Public ReadOnly Property Item(ByVal oris As Integer, ByVal uspID As String, ByVal param As BreezeHourlyParameterEnum, Optional ByVal fuelType As String = Nothing) As BreezeHourlyConfigRecord
         Get
            Dim key As String = HourlyParameterFunctions.AssembleItemName(oris, uspID, param, fuelType)
            Return MyBase.Item(key) 'Throws KeyNotFoundException if key not in dictionary
         End Get
      End Property

      Public ReadOnly Property ItemOrNothing(ByVal oris As Integer, _
                                   ByVal uspID As String, _
                                   ByVal param As BreezeHourlyParameterEnum, _
                                   Optional ByVal fuelType As String = Nothing) _
                                                                  As BreezeHourlyConfigRecord
         Get
            Dim key As String = HourlyParameterFunctions.AssembleItemName(oris, uspID, param, fuelType)
            Dim val As BreezeHourlyConfigRecord = Nothing
            ' When the key is absent, val stays Nothing.
            MyBase.TryGetValue(key, val)
            Return val
         End Get
      End Property

      Public ReadOnly Property ItemOrNothing(ByVal key As String) As BreezeHourlyConfigRecord
         Get
            Dim val As BreezeHourlyConfigRecord = Nothing
            MyBase.TryGetValue(key, val)
            Return val
         End Get
      End Property

      Public ReadOnly Property ItemExists(ByVal oris As Integer, ByVal uspID As String, ByVal param As BreezeHourlyParameterEnum, Optional ByVal fuelType As String = Nothing) As Boolean
         Get
            Dim key As String = HourlyParameterFunctions.AssembleItemName(oris, uspID, param, fuelType)
            Return MyBase.ContainsKey(key)
         End Get
      End Property

      Public ReadOnly Property ItemExists(ByVal key As String) _
                     As Boolean
         Get
            Return ContainsKey(key)
         End Get
      End Property

      Public Function GetUserFriendlySortedList() As List(Of BreezeHourlyConfigRecord)
         ' Sorting a copy leaves the key order of the dictionary untouched.
         Dim sortedList As New List(Of BreezeHourlyConfigRecord)(Me.Values)
         sortedList.Sort(New BreezeHourlyConfigRecord.ComparerUserFriendly)
         Return sortedList
      End Function


      Friend Sub RemoveRecordsWithUnknownParameters()
         Dim [continue] As Boolean
         Do
            [continue] = False
            ' Removing an entry while enumerating Values makes the enumerator throw, so each
            ' removal exits the loop and the scan restarts until a full pass removes nothing.
            For Each config As BreezeHourlyConfigRecord In Me.Values
               'Parameter type of Unknown (0) is not welcome.
               If config.Parameter = BreezeHourlyParameterEnum.Unknown Then
                  Remove(config.ItemName)
                  [continue] = True
                  Exit For
               End If
            Next
         Loop While [continue]
      End Sub

      Public Function Clone() As Object Implements System.ICloneable.Clone
         ' This is a shallow copy. The clone has its own list storage but shares the record
         ' objects with this instance.
         Dim copy As New BreezeHourlyConfigDictionary()
         For Each kvp As KeyValuePair(Of String, BreezeHourlyConfigRecord) In Me
            copy.Add(kvp.Key, kvp.Value)
         Next
         Return copy
      End Function

   End Class

End Namespace
