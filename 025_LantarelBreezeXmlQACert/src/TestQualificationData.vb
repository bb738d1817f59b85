' Adds typed views over TestQualificationData's text members. Each property ending in an
' underscore parses its string member when read and formats a value back into it when set. These
' properties are XmlIgnore'd, so only the string members reach the XML. Text that is empty or
' cannot be parsed reads as Nothing, and setting Nothing stores an empty string. AreEnumValuesOK_
' checks that TestClaimCode holds a named member.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports Lantarel.Common.General
Imports System.Globalization


Namespace Lantarel.Breeze.XmlQACert


#Region "INTERMEDIATE VB CLASSES"


#Region " Test Qualification Data "

    Partial Public Class TestQualificationData

        ''' <summary>
        ''' An enum field can hold a number with no named member, for example after an integer is
        ''' cast into it, and Enum.IsDefined catches that case. When it fails, RaiseMessage gets the
        ''' class name and errorDesc as context, and the method returns False.
        ''' </summary>
        Public Overloads Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean
            Dim IsOk As Boolean = True
            If Not [Enum].IsDefined(GetType(TestClaimCodeType), Me.TestClaimCode) Then
                RaiseMessage(SeverityLevel.Err, "BXQA-0132", String.Format("TestClaimCode has illegal value '{0}'.", FirstEnumName(Me.TestClaimCode)), New String() {Me.GetType.Name, errorDesc})
                IsOk = False
            End If

            Return IsOk
        End Function

        ' Begin date
        <XmlIgnore()> _
        Public Property BeginDate_() As Date?
            Get
                Dim d As Date
                ' Date.TryParse uses the current culture. An empty or Nothing BeginDate fails the
                ' parse, so the property returns Nothing.
                If Date.TryParse(Me.BeginDate, d) Then
                    Return d
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Date?)
                If value Is Nothing Then
                    Me.BeginDate = ""
                Else
                    ' Writes the year padded to four digits and the month and day to two, so month
                    ' 3 and day 5 become "03" and "05". Any time of day on the value is dropped.
                    Me.BeginDate = String.Format("{0:0000}-{1:00}-{2:00}", value.Value.Year, value.Value.Month, value.Value.Day)
                End If
            End Set
        End Property

        ' End date
        <XmlIgnore()> _
        Public Property EndDate_() As Date?
            Get
                Dim d As Date
                If Date.TryParse(Me.EndDate, d) Then
                    Return d
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Date?)
                If value Is Nothing Then
                    Me.EndDate = ""
                Else
                    Me.EndDate = String.Format("{0:0000}-{1:00}-{2:00}", value.Value.Year, value.Value.Month, value.Value.Day)
                End If
            End Set
        End Property

        ' High load percentage
        <XmlIgnore()> _
        Public Property HighLoadPercentage_() As Decimal?
            Get
                Dim d As Decimal
                ' NumberStyles.Number accepts a sign, thousands separators and surrounding spaces,
                ' so " 1,000.5 " reads as 1000.5. Empty text fails and gives Nothing.
                If Decimal.TryParse(Me.HighLoadPercentage, NumberStyles.Number, CultureInfo.InvariantCulture, d) Then
                    Return d
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Decimal?)
                If value Is Nothing Then
                    Me.HighLoadPercentage = ""
                Else
                    ' Rounded to one decimal place in the invariant culture: 87.46 becomes "87.5"
                    ' under any culture. The getter parses with the same culture.
                    Me.HighLoadPercentage = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
                End If
            End Set
        End Property

        ' Mid load percentage
        <XmlIgnore()> _
        Public Property MidLoadPercentage_() As Decimal?
            Get
                Dim d As Decimal
                If Decimal.TryParse(Me.MidLoadPercentage, NumberStyles.Number, CultureInfo.InvariantCulture, d) Then
                    Return d
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Decimal?)
                If value Is Nothing Then
                    Me.MidLoadPercentage = ""
                Else
                    ' F1 keeps one decimal place, so 50 is stored as "50.0" and 12.34 as "12.3".
                    Me.MidLoadPercentage = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
                End If
            End Set
        End Property

        ' Low load percentage
        <XmlIgnore()> _
        Public Property LowLoadPercentage_() As Decimal?
            Get
                Dim d As Decimal
                If Decimal.TryParse(Me.LowLoadPercentage, NumberStyles.Number, CultureInfo.InvariantCulture, d) Then
                    Return d
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Decimal?)
                If value Is Nothing Then
                    Me.LowLoadPercentage = ""
                Else
                    ' Uses the same invariant one-decimal form as the high and mid percentages, so
                    ' all three round-trip through their getters with the same precision.
                    Me.LowLoadPercentage = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
                End If
            End Set
        End Property

    End Class

#End Region


#End Region


End Namespace
