Imports Lantarel.Common.General

''' <summary>
''' A single accumulated number tied to the config field it serves. Its key is the field's tagname.
''' </summary>
Public Class SummaryItem

    'Private key variables (private variables can only be accessed thru the public property declarations
    Private mValue As Double                    'Total value of summary item (Minutes for downtime, #times for exceedences)
    Private mConfigField As XDP_ConfigField    'store pointer to config field...most are not required but allows for multiple uses of the base class

#Region " Public Property "

    ''' <summary>
    ''' Leaves ConfigField Nothing. Key, SearchString and HourMinutes all need one.
    ''' </summary>
    Public Sub New()
        'nothing to see here...
    End Sub

    Public Sub New(ByVal ConfigField As XDP_ConfigField)
        mConfigField = ConfigField
        mValue = 0
    End Sub

    Public Sub Add(ByVal NumberToAdd As Double)
        mValue += NumberToAdd
    End Sub

    Public Sub Increment()
        mValue += 1
    End Sub

    ''' <summary>
    ''' Treats the value as minutes. For 135, HH:MM gives "2:15", HH gives "2" and MM gives "135".
    ''' Auto gives "2:15", and for 120 auto gives "2".
    ''' </summary>
    Public ReadOnly Property HourMinutes() As String
        Get
            Dim dblMins As Double = mValue Mod 60
            Dim intHours As Integer = CInt(mValue) \ 60
            Select Case mConfigField.Format.ToUpper
                Case "HH:MM"
                    Return CStr(intHours) & ":" & dblMins.ToString("00")

                Case "HH"
                    Return CStr(intHours)

                Case "MM"
                    Return mValue.ToString("00")

                Case Else '[default], including "AUTO"
                    If dblMins > 0 Then
                        Return CStr(intHours) & ":" & dblMins.ToString("00")
                    Else
                        Return CStr(intHours)
                    End If

            End Select
        End Get

    End Property

    Public ReadOnly Property ConfigField() As XDP_ConfigField
        Get
            Return mConfigField
        End Get
    End Property

    Public ReadOnly Property SearchString() As String
        Get
            'Return Searchstring assigned to this summaryitem
            Dim parts() As String = Split(mConfigField.SourceArgs, ";")
            ' With no second ";" part there is no search string, and "" is returned.
            If parts.GetUpperBound(0) < 1 Then Return "" Else Return parts(SrcArg_SearchString)
        End Get
    End Property

    Public ReadOnly Property SearchArray() As String()
        Get
            ' The quoted part of the search string is split on "|" into the individual search
            ' terms.
            Return Split(StringRoutines.ExtractEnclosedString(SearchString, Chr(34), Chr(34), 0, True), "|")
        End Get
    End Property

    Public ReadOnly Property Key() As String
        Get
            Return mConfigField.TagName
        End Get
    End Property

    Public Property Value() As Double
        Set(ByVal value As Double)
            mValue = value
        End Set
        Get
            Return mValue
        End Get
    End Property

#End Region

End Class
