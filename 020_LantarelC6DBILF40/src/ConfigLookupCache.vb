Imports Lantarel.C6.Messages

''' <summary>
''' Caches lookup records per site, table and class in one dictionary that holds both the loaded
''' records and the pending changes, told apart by the key suffix. Setup must run before any other
''' member, because the dictionary and the statistic timer are created there.
''' </summary>
Public Class ConfigLookupCache

#Region "Member variables"

    '============================================================================================================================================================
    ' When creating a Web interface, it was found that some of the website pages would call multiple other underlying pages.
    ' For example, ConfigTypePrinting page, which calls overview, characteristics and PDP pages.
    ' Each of these underneath pages would request data once, for example printing charcteristics, once the overview page has been displayed.
    '
    ' This led to the situation where every call to lookup site information would require 3 calls to the database to lookup a detail record.
    '
    ' So, we need a way to cache data such as Style and MainTypes.
    ' So we need a way to reduce multiples of transaction call to the database for values that are unlikely to change.
    '
    ' So, we are going to create a LookupCache to some lookup records.
    '============================================================================================================================================================

    Private mobjConfigDB As CedarDBConfig

    '--------------------------------------------------------------------------------------------------------------------------------------------------------
    ' This dictionary of collections is used to store the data that is read from the database.
    ' Each collection contains ItemName and ItemValue for a specific Lookup
    '--------------------------------------------------------------------------------------------------------------------------------------------------------
    Private mTopLevelDictionary As TopLevelDictionary

    '--------------------------------------------------------------------------------------------------------------------------------------------------------
    'Statistic timer for refreshing all caches
    '--------------------------------------------------------------------------------------------------------------------------------------------------------
    Private mobjStatBuilder_RefreshAllCaches As StatisticBuilder

#End Region

#Region "Class level methods"

#Region "Inner classes"

    Private Class TopLevelDictionary
        Inherits Dictionary(Of String, LowLevelDictionary)

        ''' <summary>
        ''' Builds a key from the site, the numeric table value and the class, e.g. site "S1", table
        ''' 3 and class "Print" give "S1+3+Print+cache" or "S1+3+Print+dirty". ParseKey splits on
        ''' '+', so siteID and configClass must not contain '+'.
        ''' </summary>
        Public Shared Function BuildKey(ByVal siteID As String,
                                        ByVal lngTable As ConfigTableEnum,
                                        ByVal configClass As String,
                                        ByVal getKeyForDirtyItems As Boolean) As String
            If getKeyForDirtyItems Then
                Return String.Format("{0}+{1}+{2}+dirty", siteID, CInt(lngTable), configClass)
            Else
                Return String.Format("{0}+{1}+{2}+cache", siteID, CInt(lngTable), configClass)
            End If
        End Function

        Public Shared Sub ParseKey(ByVal key As String,
                                   ByRef siteID As String,
                                   ByRef lngTable As ConfigTableEnum,
                                   ByRef configClass As String,
                                   ByRef isForDirtyCollection As Boolean)
            Debug.Assert(Not String.IsNullOrEmpty(key), "C6DBIL-0055")

            ' The outputs are reset first, so a key that cannot be parsed leaves these defaults
            ' after the error is raised.
            siteID = Nothing
            lngTable = ConfigTableEnum.ConfigTable
            configClass = Nothing
            isForDirtyCollection = False

            Try
                Dim arr() As String = key.Split("+"c)
                siteID = arr(0)
                lngTable = CType(CInt(arr(1)), ConfigTableEnum)
                configClass = arr(2)
                isForDirtyCollection = (arr(3) = "dirty")

            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0056", String.Format("Cannot parse key '{0}'", key), ex)
            End Try
        End Sub
    End Class

    Private Class LowLevelDictionary

        Public ReadOnly LookupItems As IDictionary(Of String, ConfigLookupItem)
        Public ReadOnly SiteID As String
        Public ReadOnly Key As String

        Public Sub New(ByVal siteID As String, ByVal key As String)
            LookupItems = New Dictionary(Of String, ConfigLookupItem)
            Me.SiteID = siteID
            Me.Key = key
        End Sub

        Public Sub New(ByVal d As IDictionary(Of String, ConfigLookupItem),
                       ByVal siteID As String,
                       ByVal key As String)
            Debug.Assert(d IsNot Nothing, "C6DBIL-0054")
            LookupItems = d
            Me.SiteID = siteID
            Me.Key = key
        End Sub

    End Class

#End Region

    Friend Sub Setup(ByVal objConfigDB As CedarDBConfig)
        mobjConfigDB = objConfigDB

        mTopLevelDictionary = New TopLevelDictionary

        mobjStatBuilder_RefreshAllCaches = New StatisticBuilder
        mobjStatBuilder_RefreshAllCaches.Description = "C6DBIL-0057:ConfigLookupCache:RefreshAllCaches"
    End Sub

    Friend Sub Teardown()
        ' Changes are saved before the database reference is cleared, because SaveChanges uses it.
        SaveAllDirty()
        mobjConfigDB = Nothing
    End Sub

    Private Function GetLowLevelDictionary(ByVal siteID As String,
                                           ByVal lngTable As ConfigTableEnum,
                                           ByVal configClass As String) As LowLevelDictionary

        Dim objLowLevelDictionary As LowLevelDictionary = Nothing
        Dim key As String = TopLevelDictionary.BuildKey(siteID, lngTable, configClass, False)

        'Try to find existing low level dictionary
        If Not mTopLevelDictionary.ContainsKey(key) Then
            ' On a miss the records are loaded from the database, saving any pending changes for
            ' this key first.
            RefreshCache(siteID, lngTable, configClass, True)
        End If

        'If we still don't have a low level dictionary, then we have an unexpected error
        If Not mTopLevelDictionary.TryGetValue(key, objLowLevelDictionary) Then
            Debug.Assert(False, "C6DBIL-0058")
            Err.Clear()
            ' This empty dictionary is not added to the top level dictionary, so items added to it
            ' are not kept.
            objLowLevelDictionary = New LowLevelDictionary(siteID, key)
        End If

        Return objLowLevelDictionary
    End Function

    Private Function GetLowLevelDirtyDictionary(ByVal siteID As String,
                                                ByVal lngTable As ConfigTableEnum,
                                                ByVal configClass As String,
                                                ByVal createIfDoesntExist As Boolean) As LowLevelDictionary

        Dim objLowLevelDictionary As LowLevelDictionary = Nothing
        Dim key As String = TopLevelDictionary.BuildKey(siteID, lngTable, configClass, True)

        'Try to find existing low level dictionary
        If Not mTopLevelDictionary.ContainsKey(key) Then
            ' Nothing is returned only when the entry is absent and creation was not asked for.
            If createIfDoesntExist Then
                'Create new low level dictionary
                objLowLevelDictionary = New LowLevelDictionary(siteID, key)

                'Add low level dictionary to the top level dictionary
                mTopLevelDictionary.Add(key, objLowLevelDictionary)
            Else
                'Return Nothing if we are not going to create the low level dictionary
                Return Nothing
            End If
        End If

        Return mTopLevelDictionary(key)
    End Function

    Public Sub ClearCache(ByVal siteID As String,
                          ByVal lngTable As ConfigTableEnum,
                          ByVal configClass As String,
                          Optional ByVal saveChangesFirst As Boolean = True)

        'First save the changes of the low level dictionary (low level data collection)
        If saveChangesFirst Then SaveChanges(siteID, lngTable, configClass)

        'Remove the Lookupcache for a specific siteID, ConfigTable and ConfigClass
        Dim key As String = TopLevelDictionary.BuildKey(siteID, lngTable, configClass, False)
        ' Only the cache entry is removed here. When saveChangesFirst is False, the dirty entry
        ' stays and is still saved later.
        If mTopLevelDictionary.ContainsKey(key) Then mTopLevelDictionary.Remove(key)
    End Sub

    Public Sub RefreshAllCaches(Optional ByVal saveChangesFirst As Boolean = True)
        Dim arrKeys As Dictionary(Of String, LowLevelDictionary).KeyCollection
        Dim siteID As String = Nothing
        Dim lngTable As ConfigTableEnum
        Dim configClass As String = Nothing
        Dim isForDirtyCollection As Boolean

        arrKeys = mTopLevelDictionary.Keys
        If arrKeys.Count = 0 Then Exit Sub

        mobjStatBuilder_RefreshAllCaches.StartTiming(False)
        ' The keys are copied into a list because RefreshCache removes and re-adds entries, which
        ' would break enumeration of the live key collection.
        For Each key As String In New List(Of String)(arrKeys)
            TopLevelDictionary.ParseKey(key, siteID, lngTable, configClass, isForDirtyCollection)
            ' Dirty entries are skipped here because RefreshCache for the matching cache key
            ' either saves them or discards them.
            If Not isForDirtyCollection Then
                RefreshCache(siteID, lngTable, configClass, saveChangesFirst)
            End If
        Next
        mobjStatBuilder_RefreshAllCaches.StopTiming(True)
    End Sub

    Public Sub RefreshCache(ByVal siteID As String,
                            ByVal lngTable As ConfigTableEnum,
                            ByVal configClass As String,
                            Optional ByVal saveChangesFirst As Boolean = True)
        Dim key As String
        Dim objlowlevelDict As LowLevelDictionary = Nothing

        ' When saveChangesFirst is False, pending changes for this key are discarded rather than
        ' written.
        If saveChangesFirst Then
            SaveChanges(siteID, lngTable, configClass)
        Else
            'Remove dirty dictionary first
            key = TopLevelDictionary.BuildKey(siteID, lngTable, configClass, True)
            If mTopLevelDictionary.ContainsKey(key) Then mTopLevelDictionary.Remove(key)
            key = Nothing
        End If

        'Remove this lookup record, so it can be requeried
        key = TopLevelDictionary.BuildKey(siteID, lngTable, configClass, False)
        If mTopLevelDictionary.ContainsKey(key) Then mTopLevelDictionary.Remove(key)

        ' Passing Nothing as the item name loads every record for this site, table and class.
        objlowlevelDict = New LowLevelDictionary(mobjConfigDB.GetLookupRecords(siteID, lngTable, configClass, Nothing), siteID, key)
        mTopLevelDictionary.Add(key, objlowlevelDict)
    End Sub

    Public Function GetLookupRecord(ByVal siteID As String,
                                    ByVal lngTable As ConfigTableEnum,
                                    ByVal configClass As String,
                                    ByVal itemName As String,
                                    Optional ByRef strDefaultValue As String = Nothing) As ConfigLookupItem
        Dim objLowLevelDict As LowLevelDictionary = GetLowLevelDictionary(siteID, lngTable, configClass)
        Dim retVal As ConfigLookupItem = Nothing

        If Not objLowLevelDict.LookupItems.TryGetValue(itemName, retVal) Then
            'If the lookup item does not exist yet, return a default config lookup item with null values
            retVal = New ConfigLookupItem(Nothing, siteID, itemName, strDefaultValue, Nothing)
        End If

        Return retVal
    End Function

    Public Function GetLookupRecords(ByVal siteID As String,
                                     ByVal lngTable As ConfigTableEnum,
                                     ByVal configClass As String,
                                     Optional ByVal itemName As String = Nothing) As IDictionary(Of String, ConfigLookupItem)
        Dim objLowLevelDict As LowLevelDictionary
        Dim retVal As Dictionary(Of String, ConfigLookupItem)
        Dim retItem As ConfigLookupItem = Nothing

        If String.IsNullOrEmpty(itemName) Then
            ' This is the live cached dictionary, so changes made to it by callers alter the cache
            ' without marking it dirty.
            Return GetLowLevelDictionary(siteID, lngTable, configClass).LookupItems
        Else
            ' With an item name the result is a new dictionary holding zero or one entry.
            retVal = New Dictionary(Of String, ConfigLookupItem)
            objLowLevelDict = GetLowLevelDictionary(siteID, lngTable, configClass)
            If objLowLevelDict.LookupItems.TryGetValue(itemName, retItem) Then
                retVal.Add(itemName, retItem)
            End If
            Return retVal
        End If
    End Function

    Public Sub SaveLookupValue(ByVal siteID As String,
                               ByVal lngTable As ConfigTableEnum,
                               ByVal configClass As String,
                               ByVal itemName As String,
                               ByVal strItemValue As String)
        'Simplified call, to save an item value, with no description
        'This version then calls SaveLookupValue2, so SaveLookupValue was maybe redundant, but we need backward compatibility

        SaveLookupValue2(siteID, lngTable, configClass, itemName, strItemValue)
    End Sub

    Public Sub SaveLookupValue2(ByVal siteID As String,
                                ByVal lngTable As ConfigTableEnum,
                                ByVal configClass As String,
                                ByVal itemName As String,
                                ByVal strItemValue As String,
                                Optional ByVal strItemDescription As String = "",
                                Optional ByVal blnOverwriteExistingValue As Boolean = True)
        Dim objLowLevelDict As LowLevelDictionary = GetLowLevelDictionary(siteID, lngTable, configClass)
        Dim objLookupItem As ConfigLookupItem = Nothing
        Dim objLowLevelDirtyDict As LowLevelDictionary
        Dim hasChanges As Boolean

        'Try to find existing lookup item with the specified itemName
        If Not objLowLevelDict.LookupItems.TryGetValue(itemName, objLookupItem) Then

            'The Lookup item was not in the cache, so create a new lookup item
            objLookupItem = New ConfigLookupItem(Nothing, siteID, itemName, strItemValue, strItemDescription)

            'Add a newly created lookupitem to the cache low level dictionary
            objLowLevelDict.LookupItems.Add(itemName, objLookupItem)

            'Also add the lookup item to the dirty dictionary
            objLowLevelDirtyDict = GetLowLevelDirtyDictionary(siteID, lngTable, configClass, True)
            ' The same item object is placed in both the cache and the dirty dictionary, so later
            ' edits to it are seen by both.
            objLowLevelDirtyDict.LookupItems.Add(itemName, objLookupItem)
        Else

            If String.CompareOrdinal(strItemValue, objLookupItem.ItemValue) <> 0 Then
                ' An existing value is replaced only when it differs ordinally and is either empty
                ' or overwriting is allowed.
                If String.IsNullOrEmpty(objLookupItem.ItemValue) OrElse blnOverwriteExistingValue Then
                    'Lookup item found, so set the existing lookup value in the lookup item
                    objLookupItem.ItemValue = strItemValue
                    hasChanges = True
                End If
            End If

            ' An empty description never clears an existing one.
            If Not String.IsNullOrEmpty(strItemDescription) Then
                If String.IsNullOrEmpty(objLookupItem.ItemDescription) OrElse
                   (String.CompareOrdinal(strItemDescription, objLookupItem.ItemDescription) <> 0) Then

                    objLookupItem.ItemDescription = strItemDescription
                    hasChanges = True
                End If
            End If

            'If we have changes - then mark the entry as dirty.
            If hasChanges Then
                objLowLevelDirtyDict = GetLowLevelDirtyDictionary(siteID, lngTable, configClass, True)
                ' The item is added to the dirty dictionary only once, however many times it
                ' changes before a save.
                If Not objLowLevelDirtyDict.LookupItems.ContainsKey(itemName) Then
                    objLowLevelDirtyDict.LookupItems.Add(itemName, objLookupItem)
                End If
            End If
        End If
    End Sub

    Public Function IsDirty(ByVal siteID As String,
                            ByVal lngTable As ConfigTableEnum,
                            ByVal configClass As String) As Boolean
        ' A dirty entry exists only while there are unsaved changes, because SaveChanges removes
        ' it.
        Return GetLowLevelDirtyDictionary(siteID, lngTable, configClass, False) IsNot Nothing
    End Function

    Public Function SaveChanges(ByVal siteID As String,
                                ByVal lngTable As ConfigTableEnum,
                                ByVal configClass As String) As Boolean
        'Only save when there is something to save i.e. when the low level dictionary contains new or changed values
        Dim retVal As Boolean = True
        Dim objLowLevelDict As LowLevelDictionary = GetLowLevelDirtyDictionary(siteID, lngTable, configClass, False)
        ' True is returned when there is nothing to save.
        If objLowLevelDict Is Nothing Then
            Return True

        ElseIf objLowLevelDict.LookupItems.Count = 0 Then
            Debug.Assert(False, "C6DBIL-0059: dirty LLD should only exist if there is at least 1 change")
            Return True

        Else
            'Save dirty lookup items to Config DB
            retVal = retVal And mobjConfigDB.SaveUserConfigLookupItemsCore(siteID, lngTable, configClass, objLowLevelDict.LookupItems.Values, False)
            ' If the save failed, the dirty entry is kept so the changes can be saved later.
            If Not retVal Then Return False

            'Remove dirty dictionary from the top level dictionary
            mTopLevelDictionary.Remove(objLowLevelDict.Key)
            ' The dirty entry has already been removed, so the reload below runs with
            ' saveChangesFirst False and does not call SaveChanges again.
            objLowLevelDict = Nothing

            'Refresh cache for the saved items only (User data + lookup item names), not all Lookup caches !!!
            RefreshCache(siteID, lngTable, configClass, False)
            Return retVal
        End If
    End Function

    Private Sub SaveAllDirty()
        Dim arrKeys As Dictionary(Of String, LowLevelDictionary).KeyCollection
        Dim siteID As String = Nothing
        Dim lngTable As ConfigTableEnum
        Dim configClass As String = Nothing
        Dim isForDirtyCollection As Boolean

        Try
            arrKeys = mTopLevelDictionary.Keys
            If arrKeys.Count = 0 Then Exit Sub

            ' The keys are copied into a list because SaveChanges removes dirty entries and
            ' reloads cache entries while the loop runs.
            For Each key As String In New List(Of String)(arrKeys)
                TopLevelDictionary.ParseKey(key, siteID, lngTable, configClass, isForDirtyCollection)
                If isForDirtyCollection Then
                    SaveChanges(siteID, lngTable, configClass)
                End If
            Next

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0060", "Cannot save changes to Lookup records", ex)
        End Try
    End Sub

#End Region

End Class
