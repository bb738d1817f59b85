' Wraps a late-bound COM lookup-table object and forwards open, close, site setup, single-item,
' list, save, delete and refresh calls to it. The constructor picks one of two ProgIDs from
' COMWrapperVersion. Failures of the forwarded calls are caught and reported through RaiseMessage,
' each with its own CCAXB code, instead of being thrown. Problem text that the COM side collects
' is drained into messages right after construction and again in Dispose before the object is
' released. Items travel as LTSItemRecord objects bound to the wrapper that made them: callers get
' records from CreateItem or the Get methods, change them and pass them to SaveItem.
Imports Lantarel.Common.General

Public Class LTSMainWrapper : Implements IDisposable
   Private mIsDisposed As Boolean
   ''' <summary>
   ''' Typed As Object, so every member call on it is late-bound and resolved at runtime, and both
   ''' ProgIDs only need to expose members with the names used here. It is Nothing after a failed
   ''' creation or after Cleanup, and each public member checks for that before calling it.
   ''' </summary>
   Private mLTSMainWrapperCOM As Object
   ''' <summary>
   ''' Set to Unknown whenever creation fails, so COMVersion lets callers tell a wrapper that has no
   ''' COM object behind it.
   ''' </summary>
   Private mWrapperVersion As COMWrapperVersion

   Sub New(Optional ByVal version As COMWrapperVersion = COMWrapperVersion.Cedar4Wrapper)
      Select Case version
         Case COMWrapperVersion.Cedar4Wrapper
            Try
               mWrapperVersion = version
               mLTSMainWrapperCOM = CreateObject("CWrapperDN.LTSMainWrapper")
            Catch ex As Exception
               mLTSMainWrapperCOM = Nothing
               mWrapperVersion = COMWrapperVersion.Unknown
               ' Exit Sub also skips the first message drain. The instance still exists, but from
               ' now on every member returns early, returns empty, or returns Nothing.
               RaiseMessage(SeverityLevel.ErrorMsg, "CCAXB-0056", "Can't create COM object CWrapperDN.LTSMainWrapper.",
                            ex.Message)
               Exit Sub
            End Try
         Case COMWrapperVersion.Cedar5Wrapper
            Try
               mWrapperVersion = version
               mLTSMainWrapperCOM = CreateObject("C5WrapperDN.LookUpWrapper")
            Catch ex As Exception
               mLTSMainWrapperCOM = Nothing
               mWrapperVersion = COMWrapperVersion.Unknown
               RaiseMessage(SeverityLevel.ErrorMsg, "CCAXB-0346", "Can't create COM object C5WrapperDN.LookUpWrapper.",
                            ex.Message)
               Exit Sub
            End Try
         Case Else
            mWrapperVersion = COMWrapperVersion.Unknown
            ' This is the only constructor path that throws; creation failures are reported as
            ' messages instead.
            Throw New ArgumentOutOfRangeException
      End Select

      ' Reports any problems the COM object gathered while it was being created.
      Call ProcessNewDIMessages()
   End Sub

   Public ReadOnly Property COMVersion As COMWrapperVersion
      Get
         Return mWrapperVersion
      End Get
   End Property


   ''' <summary>
   ''' Only Dispose calls this. It drains messages first, because once the reference is released the
   ''' problem list can no longer be read.
   ''' </summary>
   Private Sub Cleanup()
      If mLTSMainWrapperCOM IsNot Nothing Then
         ' *** Process any last messages before closing up
         Call ProcessNewDIMessages()

         If System.Runtime.InteropServices.Marshal.IsComObject(mLTSMainWrapperCOM) Then
            System.Runtime.InteropServices.Marshal.FinalReleaseComObject(mLTSMainWrapperCOM)
         End If
         mLTSMainWrapperCOM = Nothing
      End If
   End Sub


   ''' <summary>
   ''' Cleanup must run before mIsDisposed is set to True, because ProcessNewDIMessages exits at
   ''' once on a disposed wrapper and the final messages would be lost. A second Dispose call does
   ''' nothing.
   ''' </summary>
   Public Sub Dispose() Implements IDisposable.Dispose
      If Not mIsDisposed Then
         Call Cleanup()
         GC.SuppressFinalize(Me)

         mIsDisposed = True
      End If
   End Sub

   ''' <summary>
   ''' Unlike the item members, the table and site members return silently after Dispose instead of
   ''' throwing ObjectDisposedException.
   ''' </summary>
   Public Sub LTOpen(ByVal strDBName As String, ByVal strLookupTableName As String)
      If mIsDisposed Then Exit Sub
      If mLTSMainWrapperCOM Is Nothing Then Exit Sub

      Try
         mLTSMainWrapperCOM.LTOpen(strDBName, strLookupTableName)
      Catch ex As Exception
         RaiseMessage(SeverityLevel.ErrorMsg, "CCAXB-0057", "Can't get open lookup table.", ex.Message)
      End Try
   End Sub

   Public Sub LTClose()
      If mIsDisposed Then Exit Sub
      If mLTSMainWrapperCOM Is Nothing Then Exit Sub

      Try
         mLTSMainWrapperCOM.LTClose()
      Catch ex As Exception
         RaiseMessage(SeverityLevel.ErrorMsg, "CCAXB-0058", "Can't close lookup table.", ex.Message)
      End Try
   End Sub


   Public Function SetupSiteID(ByVal siteID As String, ByVal configConnection As String, ByVal alarmConnection As String, ByVal dataConnection As String, ByVal shortDataConnection As String, ByVal realConnection As String) As Boolean
      If mIsDisposed Then Return False
      If mLTSMainWrapperCOM Is Nothing Then Return False

      Dim isOK As Boolean = True

      Try
         ' The late-bound result is converted to Boolean. Any exception, including a failed
         ' conversion, turns the result into False.
         isOK = mLTSMainWrapperCOM.SetupSiteID(siteID, configConnection, alarmConnection, dataConnection, shortDataConnection, realConnection)
      Catch ex As Exception
         isOK = False
         RaiseMessage(SeverityLevel.ErrorMsg, "CCAXB-0195", "Can't setup lookup table.", ex.Message)
      End Try

      Return isOK
   End Function


   Private Sub ProcessNewDIMessages()
      If mIsDisposed Then Exit Sub
      If mLTSMainWrapperCOM Is Nothing Then Exit Sub

      Dim strMessages As String = ""
      Try
         strMessages = CStr(mLTSMainWrapperCOM.GetAndClearProblemsList)

         ' When IsStringNZ reports True for the fetched list, nothing is raised. A failed fetch is
         ' reported once and also ends the drain.
         If IsStringNZ(strMessages) Then Exit Sub
      Catch ex As Exception
         RaiseMessage(SeverityLevel.ErrorMsg, "CCAXB-0059", "Can't get DI messages.", ex.Message)
         Exit Sub
      End Try

      ' Entries are tab-separated and each becomes a MsgOnly message with an empty code. For
      ' example, "a", a tab, then "b" gives two messages, "a" and "b", and text with no tab gives
      ' one message.
      Dim strArray() As String = strMessages.Split(CType(vbTab, Char))
      Dim intIndex As Integer
      For intIndex = 0 To strArray.GetUpperBound(0)
         RaiseMessage(SeverityLevel.MsgOnly, "", strArray(intIndex))
      Next
   End Sub


   ''' <summary>
   ''' Throws after Dispose. It returns "" both when no COM object exists and when the call fails,
   ''' so "" alone does not tell these cases apart.
   ''' </summary>
   Public ReadOnly Property DBName() As String
      Get
         If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
         End If
         If mLTSMainWrapperCOM Is Nothing Then
            Return ""
         End If

         Dim strTemp As String = ""
         Try
            strTemp = CStr(mLTSMainWrapperCOM.GetDBName)
         Catch ex As Exception
            RaiseMessage(SeverityLevel.ErrorMsg, "CCAXB-0060", "Can't get DBName.", ex.Message)
            strTemp = ""
         End Try

         Return strTemp
      End Get
   End Property

   Public ReadOnly Property TableName() As String
      Get
         If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
         End If
         If mLTSMainWrapperCOM Is Nothing Then
            Return ""
         End If

         Dim strTemp As String = ""
         Try
            strTemp = CStr(mLTSMainWrapperCOM.GetTableName)
         Catch ex As Exception
            RaiseMessage(SeverityLevel.ErrorMsg, "CCAXB-0061", "Can't get TableName.", ex.Message)
            strTemp = ""
         End Try

         Return strTemp
      End Get
   End Property


   ''' <summary>
   ''' Makes no COM call. The record only holds the name until SaveItem writes it, and the result is
   ''' Nothing when there is no COM object.
   ''' </summary>
   Public Function CreateItem(ByVal strItemName As String) As LTSItemRecord
      If mIsDisposed Then
         Throw New ObjectDisposedException(TypeName(Me))
      End If
      If mLTSMainWrapperCOM Is Nothing Then
         Return Nothing
      End If

      Dim objItem As LTSItemRecord = New LTSItemRecord
      Call objItem.Setup(Me)
      objItem.ItemName = strItemName

      Return objItem
   End Function

   Public Sub DeleteItem(ByVal strItemName As String)
      If mIsDisposed Then
         Throw New ObjectDisposedException(TypeName(Me))
      End If
      If mLTSMainWrapperCOM Is Nothing Then Exit Sub

      Try
         mLTSMainWrapperCOM.DeleteItem(strItemName)
      Catch ex As Exception
         RaiseMessage(SeverityLevel.ErrorMsg, "CCAXB-0062", "Can't delete item, '" + strItemName + "'.", ex.Message)
      End Try
   End Sub


   ''' <summary>
   ''' The record's own SiteID is not sent, so this overload saves without a site whatever the
   ''' record holds.
   ''' </summary>
   Public Sub SaveItem(ByVal objItem As LTSItemRecord, Optional ByVal blnOverwriteExistingValue As Boolean = True)
      If mIsDisposed Then
         Throw New ObjectDisposedException(TypeName(Me))
      End If
      If mLTSMainWrapperCOM Is Nothing Then Exit Sub

      Try
         mLTSMainWrapperCOM.SaveItemValue(objItem.ItemName, objItem.ItemValue, objItem.ItemDescription, blnOverwriteExistingValue)
      Catch ex As Exception
         RaiseMessage(SeverityLevel.ErrorMsg, "CCAXB-0063", "Can't save item, '" + objItem.ItemName + "'.", ex.Message)
      End Try
   End Sub

   ''' <summary>
   ''' The site comes from strSiteID, not from objItem.SiteID, so a record read for one site can be
   ''' saved under another.
   ''' </summary>
   Public Sub SaveItem(ByVal strSiteID As String, ByVal objItem As LTSItemRecord, Optional ByVal blnOverwriteExistingValue As Boolean = True)
      If mIsDisposed Then
         Throw New ObjectDisposedException(TypeName(Me))
      End If
      If mLTSMainWrapperCOM Is Nothing Then Exit Sub

      Try
         mLTSMainWrapperCOM.SaveItemValue(strSiteID, objItem.ItemName, objItem.ItemValue, objItem.ItemDescription, blnOverwriteExistingValue)
      Catch ex As Exception
         RaiseMessage(SeverityLevel.ErrorMsg, "CCAXB-0196", "Can't save item, '" + objItem.ItemName + "'.", ex.Message)
      End Try
   End Sub


   Public Sub RefreshItem(ByVal objItemRecord As LTSItemRecord)
      If mIsDisposed Then
         Throw New ObjectDisposedException(TypeName(Me))
      End If
      If mLTSMainWrapperCOM Is Nothing Then Exit Sub

      Try
         mLTSMainWrapperCOM.RefreshItem(objItemRecord.ItemName, objItemRecord.ItemValue, objItemRecord.ItemDescription)
      Catch ex As Exception
         RaiseMessage(SeverityLevel.ErrorMsg, "CCAXB-0064", "Can't refresh item, '" + objItemRecord.ItemName + "'.", ex.Message)
      End Try
   End Sub


   Public Function GetAllItems() As Collection
      If mIsDisposed Then
         Throw New ObjectDisposedException(TypeName(Me))
      End If
      If mLTSMainWrapperCOM Is Nothing Then Return Nothing

      Dim objReturnColl As New Collection
      Dim strNames() As String = Nothing
      Dim strValues() As String = Nothing
      Dim strDescrips() As String = Nothing
      Try
         ' The three arrays start as Nothing and are filled through the call's arguments. If
         ' strNames is still Nothing afterwards, GetLowerBound throws, and the Catch reports
         ' CCAXB-0065 and returns Nothing.
         mLTSMainWrapperCOM.GetAllItems(strNames, strValues, strDescrips)

         ' The loop runs from the array's own lower bound, so both 0-based and 1-based arrays from
         ' COM work. Values and descriptions are read at the same index, so a shorter array throws
         ' and the whole call returns Nothing.
         For intIndex As Integer = strNames.GetLowerBound(0) To strNames.GetUpperBound(0)
            Dim objItem As New LTSItemRecord
            Call objItem.Setup(Me)

            objItem.ItemName = strNames(intIndex)
            objItem.ItemValue = strValues(intIndex)
            objItem.ItemDescription = strDescrips(intIndex)

            ' Each record is keyed by its item name. A repeated name, for example "A" twice, makes
            ' Add throw, and the partly filled collection is thrown away for Nothing.
            Call objReturnColl.Add(objItem, objItem.ItemName)
         Next intIndex

         Return objReturnColl
      Catch ex As Exception
         RaiseMessage(SeverityLevel.ErrorMsg, "CCAXB-0065", "Can't retrieve all lookup table items.", ex.Message)
         Return Nothing
      End Try
   End Function

   Public Function GetAllItems(ByVal strSiteID As String) As Collection
      If mIsDisposed Then
         Throw New ObjectDisposedException(TypeName(Me))
      End If
      If mLTSMainWrapperCOM Is Nothing Then Return Nothing

      Dim objReturnColl As New Collection
      Dim strNames() As String = Nothing
      Dim strValues() As String = Nothing
      Dim strDescrips() As String = Nothing
      Try
         mLTSMainWrapperCOM.GetAllItems(strSiteID, strNames, strValues, strDescrips)

         For intIndex As Integer = strNames.GetLowerBound(0) To strNames.GetUpperBound(0)
            Dim objItem As New LTSItemRecord
            Call objItem.Setup(Me)

            ' Only the site overloads fill SiteID on the records they build.
            objItem.SiteID = strSiteID
            objItem.ItemName = strNames(intIndex)
            objItem.ItemValue = strValues(intIndex)
            objItem.ItemDescription = strDescrips(intIndex)

            Call objReturnColl.Add(objItem, objItem.ItemName)
         Next intIndex

         Return objReturnColl
      Catch ex As Exception
         RaiseMessage(SeverityLevel.ErrorMsg, "CCAXB-0197", "Can't retrieve all lookup table items.", ex.Message)
         Return Nothing
      End Try
   End Function


   Public Function GetSingleItem(ByVal strItemName As String, _
                                  Optional ByVal blnReturnDefaultValueIfItemDoesNotExist As Boolean = False, _
                                  Optional ByVal strDefaultValue As String = "") As LTSItemRecord
      If mIsDisposed Then
         Throw New ObjectDisposedException(TypeName(Me))
      End If
      If mLTSMainWrapperCOM Is Nothing Then Return Nothing

      Dim strItemValue As String = ""
      Dim strItemDescrip As String = ""
      Try
         ' The value and description start as "" and are expected to come back through the
         ' arguments. The record's name is the requested name, not one read from the table.
         mLTSMainWrapperCOM.GetSingleItem(strItemName, strItemValue, strItemDescrip, blnReturnDefaultValueIfItemDoesNotExist, strDefaultValue)

         Dim objItem As New LTSItemRecord
         Call objItem.Setup(Me)

         objItem.ItemName = strItemName
         objItem.ItemValue = strItemValue
         objItem.ItemDescription = strItemDescrip

         Return objItem
      Catch ex As Exception
         RaiseMessage(SeverityLevel.ErrorMsg, "CCAXB-0066", "Can't retrieve lookup table item.", ex.Message)
         Return Nothing
      End Try
   End Function

   Public Function GetSingleItem(ByVal strSiteID As String, _
                                 ByVal strItemName As String, _
                                 Optional ByVal blnReturnDefaultValueIfItemDoesNotExist As Boolean = False, _
                                 Optional ByVal strDefaultValue As String = "") As LTSItemRecord
      If mIsDisposed Then
         Throw New ObjectDisposedException(TypeName(Me))
      End If
      If mLTSMainWrapperCOM Is Nothing Then Return Nothing

      Dim strItemValue As String = ""
      Dim strItemDescrip As String = ""
      Try
         mLTSMainWrapperCOM.GetSingleItem(strSiteID, strItemName, strItemValue, strItemDescrip, strDefaultValue)

         Dim objItem As New LTSItemRecord
         Call objItem.Setup(Me)

         objItem.SiteID = strSiteID
         objItem.ItemName = strItemName
         objItem.ItemValue = strItemValue
         objItem.ItemDescription = strItemDescrip

         Return objItem
      Catch ex As Exception
         RaiseMessage(SeverityLevel.ErrorMsg, "CCAXB-0194", "Can't retrieve lookup table item.", ex.Message)
         Return Nothing
      End Try
   End Function

End Class

''' <summary>
''' One lookup-table item. The values are held here; LTSMainWrapper.SaveItem writes them to the
''' table and RefreshItem reads them back.
''' </summary>
Public Class LTSItemRecord
   ''' <summary>
   ''' Set by Setup; every record the wrapper creates is bound to it before its fields are filled.
   ''' </summary>
   Friend mLTSMainWrapper As LTSMainWrapper

   ''' <summary>
   ''' Each field defaults to "", so a field the caller never set still reaches the COM calls as an
   ''' empty string rather than Nothing.
   ''' </summary>
   Public Property SiteID As String = ""
   Public Property ItemName As String = ""
   Public Property ItemValue As String = ""
   Public Property ItemDescription As String = ""

   ''' <summary>
   ''' Binds the record to the wrapper whose table it belongs to.
   ''' </summary>
   Public Sub Setup(ByVal objLTSMainWrapper As LTSMainWrapper)
      mLTSMainWrapper = objLTSMainWrapper
   End Sub
End Class
