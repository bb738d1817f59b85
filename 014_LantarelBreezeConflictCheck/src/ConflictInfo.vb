' Holds the conflicts that the checks find, in two forms: hourly conflicts and calibration
' conflicts. An hourly conflict carries an hour, or a flag for all hours, and the items it
' affects. A calibration conflict is tied to a daily QA test summary. Each form has a list class
' that builds entries through its own Add method, counts entries per severity and clones
' shallowly. Checks append to a list through Add, and the IComparable implementations let a caller
' sort it: hourly conflicts by hour, calibration conflicts by record time, PID and scale.
Option Strict On

Imports Lantarel.Breeze.DataImport
Imports Lantarel.Common.General

'*****************************************************************************
'*****************************************************************************
Public Class OneConflict
    Implements IComparable
    ''' <summary>
    ''' The hour the conflict applies to; only the date and hour take part in sorting and in default
    ''' display, and Date.MinValue here goes with AllHours.
    ''' </summary>
    Public TStamp As Date
    Public Desc As String
    Public Severity As ConflictSeverity
    Public SourceLocation As String
    Private mAllHours As Boolean
    ''' <summary>
    ''' Kept as the caller's array reference, so one array may be shared by many conflicts, as the
    ''' MATS op code check does.
    ''' </summary>
    Public AffectedItemNames As OneConflictItemName()

    ''' <summary>
    ''' Setting True also forces TStamp to Date.MinValue, so all-hours conflicts sort before every
    ''' dated one; setting False leaves TStamp at that value until a caller assigns a real hour.
    ''' </summary>
    Public Property AllHours As Boolean
        Get
            Return mAllHours
        End Get
        Set(ByVal Value As Boolean)
            mAllHours = Value
            If mAllHours Then TStamp = Date.MinValue
        End Set
    End Property

    '*****************************************************************************
    Public Overrides Function ToString() As String
        Return Desc
    End Function
    '*****************************************************************************
    ' Implement IComparable
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

        ' A null argument counts as smaller, so this conflict sorts after it.
        If obj Is Nothing Then Return 1

        If TypeOf obj Is OneConflict Then
            ' Both stamps become fixed-width ten-digit strings cut to the hour, so ordinal
            ' comparison gives chronological order: conflicts at 14:05 and 14:50 on the same day
            ' compare as equal, while 14:50 against 15:00 gives a negative result.
            Return StrComp(Me.TStamp.ToString("yyyyMMddHH"), CType(obj, OneConflict).TStamp.ToString("yyyyMMddHH"), CompareMethod.Binary)
        ElseIf TypeOf obj Is String Then
            ' A string argument is compared as it is, so it must already be in the yyyyMMddHH
            ' form; any other text is compared only by character codes.
            Return StrComp(Me.TStamp.ToString("yyyyMMddHH"), CStr(obj), CompareMethod.Binary)
        Else
            Throw New ArgumentException("Object is not a conflict string [BCC-0146]")
        End If

    End Function
    '*****************************************************************************
    '*****************************************************************************
    Public Class OneConflictItemName
        Public ItemName As String
        Public IsValueAffected As Boolean
        Public IsMCAffected As Boolean
        ''' <summary>
        ''' By default the item's value is marked as affected and its MC is not, which is what a
        ''' one-argument call gets.
        ''' </summary>
        Public Sub New(ByVal newItemName As String, Optional ByVal newIsValueAffected As Boolean = True, Optional ByVal newIsMCAffected As Boolean = False)
            Me.ItemName = newItemName
            Me.IsValueAffected = newIsValueAffected
            Me.IsMCAffected = newIsMCAffected
        End Sub
    End Class
    '*****************************************************************************
    '*****************************************************************************
    Public ReadOnly Property TStampString(Optional ByVal formatString As String = Nothing) As String
        Get
            ' The all-hours flag wins over any format string, so such conflicts show this text
            ' rather than the Date.MinValue stamp.
            If mAllHours Then
                Return "All hours"
            ElseIf formatString IsNot Nothing Then
                Return Me.TStamp.ToString(formatString)
            Else
                ' In a .NET custom format the slash is replaced by the current culture's date
                ' separator, so this default text varies with culture.
                Return Me.TStamp.ToString("yyyy/MM/dd HH")
            End If
        End Get
    End Property
    '*****************************************************************************
End Class
'*****************************************************************************
'*****************************************************************************
Public Class ConflictCollection
    Inherits List(Of OneConflict)
    Implements ICloneable

    Public Sub New()
        MyBase.New()
    End Sub

    '*****************************************************************************
    '*****************************************************************************
    Public ReadOnly Property CountOfSerious() As Integer
        Get
            Dim res As Integer
            ' Each count walks a ToArray snapshot of the list and tallies the entries of one
            ' severity, costing a full pass per call; an empty list gives 0.
            For Each oneError As OneConflict In Me.ToArray
                If oneError.Severity = ConflictSeverity.Serious Then res += 1
            Next
            Return res
        End Get
    End Property
    '*****************************************************************************
    '*****************************************************************************
    Public ReadOnly Property CountOfOnlineWarnings() As Integer
        Get
            Dim res As Integer
            For Each oneError As OneConflict In Me.ToArray
                If oneError.Severity = ConflictSeverity.OnlineWarning Then res += 1
            Next
            Return res
        End Get
    End Property
    '*****************************************************************************
    '*****************************************************************************
    Public ReadOnly Property CountOfOfflineWarnings() As Integer
        Get
            Dim res As Integer
            For Each oneError As OneConflict In Me.ToArray
                If oneError.Severity = ConflictSeverity.OfflineWarning Then res += 1
            Next
            Return res
        End Get
    End Property
    '*****************************************************************************
    '*****************************************************************************
    Public ReadOnly Property CountOfInfo() As Integer
        Get
            Dim res As Integer
            For Each oneError As OneConflict In Me.ToArray
                If oneError.Severity = ConflictSeverity.Info Then res += 1
            Next
            Return res
        End Get
    End Property
    '*****************************************************************************
    '*****************************************************************************
    Public Shadows Sub Add(ByVal sourceCodeLocation As String, ByVal description As String, ByVal severity As ConflictSeverity, ByVal tstamp As Date, ByVal affectedItemNames As OneConflict.OneConflictItemName())
        ' Shadows hides every base Add overload by name, so through a ConflictCollection reference
        ' a conflict can only be added through this method; MyBase.Add below still reaches
        ' List.Add.
        Dim err As New OneConflict
        err.SourceLocation = sourceCodeLocation
        err.Desc = description
        err.Severity = severity
        ' Date.MinValue is the caller's signal for a conflict that spans all hours; setting
        ' AllHours then sets the stamp itself.
        If tstamp = Date.MinValue Then
            err.AllHours = True
        Else
            err.TStamp = tstamp
        End If
        ' Stored by reference, not copied.
        err.AffectedItemNames = affectedItemNames

        MyBase.Add(err)
    End Sub
    '*****************************************************************************
    '*****************************************************************************
    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' !!! Not a deep copy.
        Dim newEC As New ConflictCollection
        ' AddRange copies only references, so the clone has its own list membership but shares
        ' each OneConflict; changing a conflict's fields shows in both collections.
        newEC.AddRange(Me)
        Return newEC
    End Function
    '*****************************************************************************
End Class
'*****************************************************************************
'*****************************************************************************
Public Class OneCalConflict
    Implements IComparable
    Public Desc As String
    Public Severity As CalConflictSeverity
    Public SourceLocation As String
    ''' <summary>
    ''' The daily QA test the conflict concerns; CompareTo can order by it only when it is a
    ''' RawAccessDBDailyQAData.
    ''' </summary>
    Public TestSummary As IDailyQAData
    Public AffectedEntries As List(Of CalAffectedEntry)
    Public DuplicateTests As List(Of IDailyQAData)

    '*****************************************************************************
    Public Overrides Function ToString() As String
        Return Desc
    End Function
    '*****************************************************************************
    ' Implement IComparable
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

        If obj Is Nothing Then Return 1

        If TypeOf obj Is OneCalConflict Then
            Dim otherConflict As OneCalConflict = CType(obj, OneCalConflict)
            ' TryCast yields Nothing both for a missing summary and for any other IDailyQAData
            ' type, and the branches below treat those two cases alike.
            Dim Daily1 As CalData.RawAccessDBDailyQAData = TryCast(Me.TestSummary, CalData.RawAccessDBDailyQAData)
            Dim Daily2 As CalData.RawAccessDBDailyQAData = TryCast(otherConflict.TestSummary, CalData.RawAccessDBDailyQAData)
            If Daily1 IsNot Nothing AndAlso Daily2 IsNot Nothing Then
                ' Order is by record time, then affected PID, then analyzer scale; the result is 0
                ' only when all three match.
                If Daily1.RecordTime < Daily2.RecordTime Then
                    Return -1
                ElseIf Daily1.RecordTime > Daily2.RecordTime Then
                    Return 1
                ElseIf Daily1.AffectedPID < Daily2.AffectedPID Then
                    Return -1
                ElseIf Daily1.AffectedPID > Daily2.AffectedPID Then
                    Return 1
                ElseIf Daily1.AnalyzerScale < Daily2.AnalyzerScale Then
                    Return -1
                ElseIf Daily1.AnalyzerScale > Daily2.AnalyzerScale Then
                    Return 1
                Else
                    Return 0
                End If
            ElseIf Daily2 Is Nothing Then
                If Daily1 Is Nothing Then
                    Return 0
                Else
                    Return 1
                End If
            Else
                Return -1
            End If
        Else
            Throw New ArgumentException("Object is not a calibration conflict [BCC-0298]")
        End If

    End Function
    '*****************************************************************************
End Class
'*****************************************************************************
'*****************************************************************************
Public Class CalConflictList
    Inherits List(Of OneCalConflict)
    Implements ICloneable

    '*****************************************************************************
    '*****************************************************************************
    Public ReadOnly Property CountOfSerious() As Integer
        Get
            ' The same snapshot tally as in ConflictCollection, over the three calibration
            ' severity levels.
            Dim res As Integer = 0
            For Each oneError As OneCalConflict In Me.ToArray
                If oneError.Severity = CalConflictSeverity.Serious Then res += 1
            Next
            Return res
        End Get
    End Property
    '*****************************************************************************
    '*****************************************************************************
    Public ReadOnly Property CountOfWarnings() As Integer
        Get
            Dim res As Integer = 0
            For Each oneError As OneCalConflict In Me.ToArray
                If oneError.Severity = CalConflictSeverity.Warning Then res += 1
            Next
            Return res
        End Get
    End Property
    '*****************************************************************************
    '*****************************************************************************
    Public ReadOnly Property CountOfInfo() As Integer
        Get
            Dim res As Integer = 0
            For Each oneError As OneCalConflict In Me.ToArray
                If oneError.Severity = CalConflictSeverity.Info Then res += 1
            Next
            Return res
        End Get
    End Property
    '*****************************************************************************
    '*****************************************************************************
    Public Overloads Sub Add(ByVal sourceCodeLocation As String, ByVal description As String, _
                           ByVal severity As CalConflictSeverity, _
                           ByVal affectedTest As IDailyQAData, _
                           ByVal affectedEntries As List(Of CalAffectedEntry), _
                           ByVal duplicateTests As List(Of IDailyQAData))
        ' Overloads, unlike the Shadows in ConflictCollection, keeps List.Add(OneCalConflict)
        ' callable alongside this builder.
        Dim conf As New OneCalConflict
        conf.SourceLocation = sourceCodeLocation
        conf.Desc = description
        conf.Severity = severity
        ' The entry and duplicate lists are stored by reference, so a caller that later changes
        ' them changes this conflict too.
        conf.AffectedEntries = affectedEntries
        conf.TestSummary = affectedTest
        conf.DuplicateTests = duplicateTests

        MyBase.Add(conf)
    End Sub
    '*****************************************************************************
    '*****************************************************************************
    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' !!! Not a deep copy.
        Dim newEC As New CalConflictList
        ' Shallow like ConflictCollection.Clone: each OneCalConflict and the lists inside it stay
        ' shared between the original and the clone.
        newEC.AddRange(Me)
        Return newEC
    End Function
    '*****************************************************************************
End Class
'*****************************************************************************
