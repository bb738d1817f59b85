' Wraps a late-bound occurrence object and exposes its fields as typed properties, each one a
' guarded late-bound read or write. A constructor fixes two flags, excursion and downtime, either
' by asking the object once or by taking them from the caller. Every property without a parameter
' then uses those flags to choose between the object's Excursion_ and Downtime_ members. The
' overloads that take an OccurrenceTypeEnum ignore the flags and pick the member directly. An
' exception from a late-bound call is reported through MessageRaising.RaiseMessage with Critical
' severity and a message code of its own, and the property returns the default it started with
' instead of throwing.
Imports Lantarel.Common.General

Public Class OccurrenceRecordWrapper
   ''' <summary>
   ''' Late-bound target of every property below; both public constructors reject Nothing, and
   ''' Friend lets other code in the same assembly reach the wrapped object.
   ''' </summary>
   Friend mcomOccWrapper As Object
   ''' <summary>
   ''' Cached type flags read by the properties without a parameter. Both may be True at once; then
   ''' OccurrenceType is null, getters read the downtime members and setters write to both.
   ''' </summary>
   Private mIsExceedence As Boolean = False
   Private mIsDowntime As Boolean = False
   ''' <summary>
   ''' Private, so code outside the class cannot build a wrapper without an object to wrap.
   ''' </summary>
   Private Sub New()
   End Sub
   Public Sub New(ByVal obj As Object)
      ' The Nothing check sits outside the Try, so the caller gets the ArgumentNullException
      ' rather than a raised message.
      If obj Is Nothing Then Throw New ArgumentNullException
      mcomOccWrapper = obj

      'Pre-evaluate occurrence type. Values will not change based on the instance, so this will
      'prevent multiple local evaulations each time an excursion/downtime method is called.
      Try
         ' If HasExcursion succeeds but HasDowntime throws, mIsExceedence keeps its value and
         ' mIsDowntime stays False. If both throw, the wrapper acts as neither type and the
         ' flag-driven getters return their defaults.
         mIsExceedence = mcomOccWrapper.HasExcursion
         mIsDowntime = mcomOccWrapper.HasDowntime
      Catch ex As Exception
         MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0237", "Failed late bound call in occurrence constructor.", ex.Message)
      End Try
   End Sub

   ''' <summary>
   ''' Takes the flags from the caller without any late-bound call, so the object is never asked and
   ''' both flags may be set together.
   ''' </summary>
   Public Sub New(ByVal obj As Object, ByVal forceExceedence As Boolean, ByVal forceDowntime As Boolean)

      If obj Is Nothing Then Throw New ArgumentNullException
      mcomOccWrapper = obj
      mIsExceedence = forceExceedence
      mIsDowntime = forceDowntime

   End Sub


   Public ReadOnly Property IsExcursion() As Boolean
      Get
         Return mIsExceedence
      End Get
   End Property

   Public ReadOnly Property IsDowntime() As Boolean
      Get
         Return mIsDowntime
      End Get
   End Property

   Public ReadOnly Property OccurrenceType() As Nullable(Of OccurrenceTypeEnum)
      Get
         Dim occTypeVal As New Nullable(Of OccurrenceTypeEnum)

         ' Null unless exactly one flag is set: downtime only gives Downtime, excursion only gives
         ' Excursion, and both or neither give no value.
         If mIsDowntime AndAlso Not mIsExceedence Then
            occTypeVal = OccurrenceTypeEnum.Downtime
         ElseIf mIsExceedence AndAlso Not mIsDowntime Then
            occTypeVal = OccurrenceTypeEnum.Excursion
         End If

         Return occTypeVal
      End Get
   End Property





   Public ReadOnly Property AffectedPID() As Integer
      Get
         Dim pid As Integer = 0

         Try
            ' IsNumeric rejects Nothing and non-numeric text. A numeric value is converted
            ' implicitly, so 7.5 rounds to 8 and 6.5 to 6 (half to even), and a value beyond
            ' Integer range throws OverflowException, which is reported. A returned 0 can mean a
            ' real 0, a non-numeric value or a failure.
            Dim longVal = mcomOccWrapper.AffectedPID
            If IsNumeric(longVal) Then
               pid = longVal
            End If
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0216", "Failed late bound call.", ex.Message)
         End Try

         Return pid
      End Get
   End Property

   Public ReadOnly Property TStamp() As DateTime
      Get
         ' A new DateTime is DateTime.MinValue. It is returned when StartDate is not a date or the
         ' call fails, so callers must test for that value rather than Nothing.
         Dim dt As New DateTime

         Try
            Dim dtVal = mcomOccWrapper.StartDate
            If IsDate(dtVal) Then
               dt = CType(dtVal, DateTime)
            End If
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0217", "Failed late bound call.", ex.Message)
         End Try

         Return dt
      End Get
   End Property

   Public ReadOnly Property NumericValue() As Nullable(Of Decimal)
      Get
         ' Starts with no value, so a non-numeric NValue yields null instead of the 0 that
         ' AffectedPID falls back to. CDec throws OverflowException for a Double beyond Decimal
         ' range, and that is reported as CCAXB-0218.
         Dim decVal As New Nullable(Of Decimal)

         Try
            Dim obj = mcomOccWrapper.NValue
            If IsNumeric(obj) Then
               decVal = CDec(obj)
            End If
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0218", "Failed late bound call.", ex.Message)
         End Try

         Return decVal
      End Get
   End Property

   Public ReadOnly Property TextValue() As String
      Get
         Dim returnString As String = ""

         Try
            ' Assigned without checks: if the member returns Nothing, Nothing is passed on, so the
            ' empty-string default survives only when the call throws.
            returnString = mcomOccWrapper.TextValue
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0219", "Failed late bound call.", ex.Message)
         End Try

         Return returnString
      End Get

   End Property

   Public ReadOnly Property MC() As Nullable(Of Integer)
      Get
         ' Null when MC is not numeric. CInt rounds a fractional value half to even, so 3.5
         ' becomes 4 and 2.5 becomes 2.
         Dim mcVal As New Nullable(Of Integer)

         Try
            Dim obj = mcomOccWrapper.MC
            If IsNumeric(obj) Then
               mcVal = CInt(obj)
            End If
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0220", "Failed late bound call.", ex.Message)
         End Try

         Return mcVal
      End Get
   End Property

   Public Overloads ReadOnly Property OccurrencePID() As Integer
      Get
         Dim pid As Integer = 0

         Try
            Dim longVal As Object = Nothing
            ' Downtime is tested first, so with both flags set Downtime_PID is read. With neither
            ' flag longVal stays Nothing, IsNumeric rejects it, and 0 is returned.
            If mIsDowntime Then
               longVal = mcomOccWrapper.Downtime_PID
            ElseIf mIsExceedence Then
               longVal = mcomOccWrapper.Excursion_PID
            End If

            If IsNumeric(longVal) Then
               pid = longVal
            End If
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0221", "Failed late bound call.", ex.Message)
         End Try

         Return pid
      End Get

   End Property

   ''' <summary>
   ''' Ignores the cached flags and reads the member occType names, so an excursion PID can be read
   ''' from a wrapper flagged as downtime. An occType matching neither Case leaves longVal Nothing
   ''' and returns 0.
   ''' </summary>
   Public Overloads ReadOnly Property OccurrencePID(ByVal occType As OccurrenceTypeEnum) As Integer
      Get
         Dim pid As Integer = 0

         Try
            Dim longVal As Object = Nothing
            Select Case occType
               Case OccurrenceTypeEnum.Excursion
                  longVal = mcomOccWrapper.Excursion_PID
               Case OccurrenceTypeEnum.Downtime
                  longVal = mcomOccWrapper.Downtime_PID
            End Select

            If IsNumeric(longVal) Then
               pid = longVal
            End If
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0222", "Failed late bound call.", ex.Message)
         End Try

         Return pid
      End Get

   End Property

   Public Overloads Property ReasonText() As String
      Get
         Dim reasonString As String = ""

         Try
            ' The getter prefers Downtime_Reason when both flags are set and returns "" when
            ' neither is.
            If mIsDowntime Then
               reasonString = mcomOccWrapper.Downtime_Reason
            ElseIf mIsExceedence Then
               reasonString = mcomOccWrapper.Excursion_Reason
            End If
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0223", "Failed late bound call.", ex.Message)

         End Try

         Return reasonString
      End Get

      Set(ByVal value As String)
         Try
            ' Unlike the getter, the setter tests each flag on its own. With both flags set the
            ' value goes to Downtime_Reason and Excursion_Reason, and with neither flag nothing is
            ' written.
            If mIsDowntime Then
               mcomOccWrapper.Downtime_Reason = value
            End If
            If mIsExceedence Then
               mcomOccWrapper.Excursion_Reason = value
            End If
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0224", "Failed late bound call.", ex.Message)
         End Try
      End Set
   End Property

   ''' <summary>
   ''' Chooses the member by occType alone. An occType matching neither Case makes the getter return
   ''' "" and the setter write nothing.
   ''' </summary>
   Public Overloads Property ReasonText(ByVal occType As OccurrenceTypeEnum) As String
      Get
         Dim reasonString As String = ""

         Try
            Select Case occType
               Case OccurrenceTypeEnum.Excursion
                  reasonString = mcomOccWrapper.Excursion_Reason
               Case OccurrenceTypeEnum.Downtime
                  reasonString = mcomOccWrapper.Downtime_Reason
            End Select

         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0225", "Failed late bound call.", ex.Message)
         End Try

         Return reasonString

      End Get

      Set(ByVal value As String)
         Try
            Select Case occType
               Case OccurrenceTypeEnum.Excursion
                  mcomOccWrapper.Excursion_Reason = value
               Case OccurrenceTypeEnum.Downtime
                  mcomOccWrapper.Downtime_Reason = value
            End Select

         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0226", "Failed late bound call.", ex.Message)
         End Try
      End Set

   End Property

   ''' <summary>
   ''' Same flag rules as ReasonText: reads prefer Downtime_Action, and writes go to every member
   ''' whose flag is set.
   ''' </summary>
   Public Overloads Property ActionText() As String
      Get
         Dim actionString As String = ""

         Try
            If mIsDowntime Then
               actionString = mcomOccWrapper.Downtime_Action
            ElseIf mIsExceedence Then
               actionString = mcomOccWrapper.Excursion_Action
            End If

         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0227", "Failed late bound call.", ex.Message)

         End Try

         Return actionString
      End Get
      Set(ByVal value As String)
         Try
            If mIsDowntime Then
               mcomOccWrapper.Downtime_Action = value
            End If
            If mIsExceedence Then
               mcomOccWrapper.Excursion_Action = value
            End If
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0228", "Failed late bound call.", ex.Message)
         End Try
      End Set
   End Property

   ''' <summary>
   ''' Counterpart of ActionText that takes a type: it reads and writes only the member occType
   ''' names, whatever the cached flags say.
   ''' </summary>
   Public Overloads Property ActionText(ByVal occType As OccurrenceTypeEnum) As String
      Get
         Dim actionString As String = ""

         Try
            Select Case occType
               Case OccurrenceTypeEnum.Excursion
                  actionString = mcomOccWrapper.Excursion_Action
               Case OccurrenceTypeEnum.Downtime
                  actionString = mcomOccWrapper.Downtime_Action
            End Select
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0229", "Failed late bound call.", ex.Message)
         End Try

         Return actionString
      End Get

      Set(ByVal value As String)
         Try
            Select Case occType
               Case OccurrenceTypeEnum.Excursion
                  mcomOccWrapper.Excursion_Action = value
               Case OccurrenceTypeEnum.Downtime
                  mcomOccWrapper.Downtime_Action = value
            End Select
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0230", "Failed late bound call.", ex.Message)
         End Try
      End Set

   End Property

   Public Overloads ReadOnly Property Excludable() As Boolean
      Get
         Dim isExcludable As Boolean = False

         Try
            Dim obj As Object = Nothing
            If mIsDowntime Then
               obj = mcomOccWrapper.Downtime_Excludable
            ElseIf mIsExceedence Then
               obj = mcomOccWrapper.Excursion_Excludable
            End If
            If obj IsNot Nothing Then
               ' Implicit conversion to Boolean: a Boolean passes through, a number gives True
               ' unless it is zero, and "True" or "False" text is parsed. Any other text throws
               ' InvalidCastException, which is reported, and False is returned.
               isExcludable = obj
            End If
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0231", "Failed late bound call.", ex.Message)

         End Try

         Return isExcludable
      End Get
   End Property


   ''' <summary>
   ''' Same Boolean conversion as above. An occType matching neither Case leaves obj Nothing and
   ''' returns False.
   ''' </summary>
   Public Overloads ReadOnly Property Excludable(ByVal occType As OccurrenceTypeEnum) As Boolean
      Get
         Dim isExcludable As Boolean = False

         Try
            Dim obj As Object = Nothing
            Select Case occType
               Case OccurrenceTypeEnum.Excursion
                  obj = mcomOccWrapper.Excursion_Excludable
               Case OccurrenceTypeEnum.Downtime
                  obj = mcomOccWrapper.Downtime_Excludable
            End Select
            If obj IsNot Nothing Then
               isExcludable = obj
            End If
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0232", "Failed late bound call.", ex.Message)
         End Try

         Return isExcludable
      End Get
   End Property

   Public Overloads ReadOnly Property Category() As String
      Get
         Dim catString As String = ""

         Try
            ' The downtime category wins when both flags are set; with neither flag an empty
            ' string is returned.
            If mIsDowntime Then
               catString = mcomOccWrapper.Downtime_Category
            ElseIf mIsExceedence Then
               catString = mcomOccWrapper.Excursion_Category
            End If
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0233", "Failed late bound call.", ex.Message)
         End Try

         Return catString
      End Get
   End Property

   Public Overloads ReadOnly Property Category(ByVal occType As OccurrenceTypeEnum) As String
      Get
         Dim catString As String = ""

         Try
            ' Reads by occType regardless of the flags; an occType matching neither Case returns
            ' "".
            Select Case occType
               Case OccurrenceTypeEnum.Excursion
                  catString = mcomOccWrapper.Excursion_Category
               Case OccurrenceTypeEnum.Downtime
                  catString = mcomOccWrapper.Downtime_Category
            End Select
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0234", "Failed late bound call.", ex.Message)
         End Try

         Return catString
      End Get
   End Property

   Public ReadOnly Property Excursion_Limit() As String
      Get
         Dim str As String = ""

         Try
            ' Read only for excursions: without the excursion flag the object is not called and ""
            ' is returned, and no overload takes a type to get past the flag.
            If mIsExceedence Then
               str = mcomOccWrapper.Excursion_Limit
            End If
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0235", "Failed late bound call.", ex.Message)
         End Try

         Return str
      End Get
   End Property
   Public ReadOnly Property Excursion_LimitPID() As Integer
      Get
         Dim pid As Integer = 0

         Try
            Dim longVal As Object = Nothing
            ' Without the excursion flag this returns 0. A numeric value converts to Integer with
            ' the same rounding and overflow handling as AffectedPID.
            If mIsExceedence Then
               longVal = mcomOccWrapper.Excursion_LimitPID
            End If

            If longVal IsNot Nothing AndAlso IsNumeric(longVal) Then
               pid = longVal
            End If
         Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "CCAXB-0236", "Failed late bound call.", ex.Message)
         End Try

         Return pid
      End Get

   End Property


   ''' <summary>
   ''' Excursion is 0 and Downtime is 1 by declaration order. The enum selects members in the
   ''' overloads that take a type and is the result of OccurrenceType.
   ''' </summary>
   Public Enum OccurrenceTypeEnum
      Excursion
      Downtime
   End Enum

End Class
