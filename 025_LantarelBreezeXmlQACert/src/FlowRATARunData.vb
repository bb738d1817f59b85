' Holds one flow RATA run: its numeric readings as XML text plus a list of RATATraverseData
' children. Each XmlIgnore'd Decimal? wrapper checks an inclusive range before writing. An
' out-of-range value raises an Error-level message and then throws ArgumentOutOfRangeException,
' leaving the backing string as it was. An in-range value is stored with a fixed number of
' decimals in invariant culture. The getters never check ranges, so out-of-range text loaded from
' XML or written through the string properties reads back unchanged. AreEnumValuesOK_ has no
' checks of its own and only gathers the results of the traverse children.
Option Explicit On
Option Strict On
Imports System.Xml.Serialization


Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports System.Globalization

Namespace Lantarel.Breeze.XmlQACert

    ''' <summary>
    ''' Flow RATA Run  
    ''' 
    ''' Use internal properties when setting values!
    ''' </summary>
    <Serializable(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), System.Diagnostics.DebuggerStepThroughAttribute(), _
    System.ComponentModel.DesignerCategoryAttribute("code"), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
    Public Class FlowRATARunData

        ''' <summary>
        ''' Numeric readings are kept as text. The matching underscore-suffixed Decimal? properties
        ''' parse these and validate and format values written through them.
        ''' </summary>
        Private numberOfTraversePointsField As String

        Private barometricPressureField As String

        Private staticStackPressureField As String

        Private percentCO2Field As String

        Private percentO2Field As String

        Private percentMoistureField As String

        Private dryMolecularWeightField As String

        Private wetMolecularWeightField As String

        Private avgVelocityWithoutWallEffectsField As String

        Private averageVelocityWithWallEffectsField As String

        Private calculatedWAFField As String

        Private averageStackFlowRateField As String

        ''' <summary>
        ''' Created empty by the constructor. The RATATraverseData setter can replace it with
        ''' another list or with Nothing.
        ''' </summary>
        Private rATATraverseDataField As List(Of RATATraverseData)

        ''' <summary>
        ''' Creating the list here gives a new run an empty, non-Nothing list. Callers can Add
        ''' traverse data without a null check.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.rATATraverseDataField = New List(Of RATATraverseData)()
        End Sub

#Region "AreEnumValuesOK"

        ''' <summary>
        ''' Gives True for a Nothing or empty list. Otherwise it gives True only if every child's
        ''' AreEnumValuesOK_ returned True. errorDesc is handed unchanged to each child.
        ''' </summary>
        Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean

            Dim retval As Boolean = True

            ' Needed because the RATATraverseData setter accepts Nothing. Without the guard, the
            ' loop would throw NullReferenceException.
            If Me.RATATraverseData IsNot Nothing Then
                For Each traverseData As RATATraverseData In Me.RATATraverseData
                    ' And, not AndAlso, so every child is still called after one fails. With
                    ' AndAlso, children after the first False would be skipped and their warnings
                    ' never raised.
                    retval = retval And traverseData.AreEnumValuesOK_(errorDesc)
                Next
            End If

            Return retval

        End Function

#End Region



#Region "BreezePropExtensions"
        ''' <summary>
        ''' Number of Traverse Points
        ''' Must be between [1-99] inclusive.
        ''' </summary>
        <XmlIgnore()> _
        Public Property NumberOfTraversePoints_ As Decimal?
            Get
                Dim val As Decimal
                ' An empty string, Nothing or unparseable text all come back as Nothing, so
                ' callers cannot tell a blank reading from bad text. TryParse uses the invariant
                ' culture, as does the String.Format in the setter.
                If Decimal.TryParse(Me.NumberOfTraversePoints, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' The range check uses the value as given, before rounding. So 0.6 throws even
                    ' though F0 would write "1", while 99.4 passes and is stored as "99".
                    If (value.Value < 1D) OrElse (value.Value > 99D) Then
                        ' The message is raised before the exception, so it is reported even if
                        ' the caller catches the exception.
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0079", String.Format("Number of traverse points {0} must be between [1-99] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException()
                    End If
                    ' F0 rounds to a whole number, so 12.6 is stored as "13". Because the value is
                    ' already known non-Nothing, CDec just unwraps it.
                    Me.NumberOfTraversePoints = String.Format(CultureInfo.InvariantCulture, "{0:F0}", CDec(value))
                Else
                    ' Nothing clears the reading to an empty string. The element is then written
                    ' empty rather than omitted.
                    Me.NumberOfTraversePoints = String.Empty
                End If
            End Set
        End Property

        ''' <summary>
        ''' Barometric Pressure  ("P-bar")
        ''' Must be between [-999.99-999.99] inclusive.
        ''' </summary>
        <XmlIgnore()> _
        Public Property BarometricPressure_ As Decimal?
            Get
                Dim val As Decimal
                ' Blank or unparseable text reads back as Nothing, just as for
                ' NumberOfTraversePoints_.
                If Decimal.TryParse(Me.BarometricPressure, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' Both bounds are accepted. -999.99 and 999.99 pass and 1000 throws. 999.994
                    ' passes the check and is stored as "999.99".
                    If (value.Value < -999.99) OrElse (value.Value > +999.99) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0080", String.Format("Barometric pressure {0} must be between [-999.99-999.99] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException()
                    End If
                    ' Two decimals, invariant culture; 12.347 becomes "12.35".
                    Me.BarometricPressure = String.Format(CultureInfo.InvariantCulture, "{0:F2}", CDec(value))
                Else
                    Me.BarometricPressure = String.Empty
                End If
            End Set
        End Property

        ''' <summary>
        ''' Static Pressure  ("P-static")
        ''' Must be between [-999.99-999.99] inclusive.
        ''' </summary>
        <XmlIgnore()> _
        Public Property StaticStackPressure_ As Decimal?
            Get
                Dim val As Decimal
                If Decimal.TryParse(Me.StaticStackPressure, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' Same range and two-decimal rule as BarometricPressure_, with its own message
                    ' code.
                    If (value.Value < -999.99) OrElse (value.Value > +999.99) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0081", String.Format("Static pressure {0} must be between [-999.99-999.99] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException()
                    End If
                    ' Rounded to two decimals with invariant digits; a negative value keeps its
                    ' minus sign.
                    Me.StaticStackPressure = String.Format(CultureInfo.InvariantCulture, "{0:F2}", CDec(value))
                Else
                    Me.StaticStackPressure = String.Empty
                End If
            End Set
        End Property

        ''' <summary>
        ''' Percent CO2
        ''' Must be between [0-100.0] inclusive.
        ''' </summary>
        <XmlIgnore()> _
        Public Property PercentCO2_ As Decimal?
            Get
                Dim val As Decimal
                If Decimal.TryParse(Me.PercentCO2, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' 0 and 100 themselves are accepted. -0.1 or 100.01 raises BXQA-0082 and
                    ' throws.
                    If (value.Value < 0D) OrElse (value.Value > 100D) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0082", String.Format("Percent CO2 {0} must be between [0.0-100.0] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException()
                    End If
                    ' One decimal; 20.94 is stored as "20.9".
                    Me.PercentCO2 = String.Format(CultureInfo.InvariantCulture, "{0:F1}", CDec(value))
                Else
                    Me.PercentCO2 = String.Empty
                End If
            End Set
        End Property

        ''' <summary>
        ''' Percent O2
        ''' Must be between [0-100.0] inclusive.
        ''' </summary>
        <XmlIgnore()> _
        Public Property PercentO2_ As Decimal?
            Get
                Dim val As Decimal
                If Decimal.TryParse(Me.PercentO2, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' Same 0 to 100 range and one-decimal storage as PercentCO2_, reported as
                    ' BXQA-0083.
                    If (value.Value < 0D) OrElse (value.Value > 100D) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0083", String.Format("Percent O2 {0} must be between [0.0-100.0] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException()
                    End If
                    Me.PercentO2 = String.Format(CultureInfo.InvariantCulture, "{0:F1}", CDec(value))
                Else
                    Me.PercentO2 = String.Empty
                End If
            End Set
        End Property

        ''' <summary>
        ''' Percent Moisture
        ''' Must be between [0-100.0] inclusive.
        ''' </summary>
        <XmlIgnore()> _
        Public Property PercentMoisture_ As Decimal?
            Get
                Dim val As Decimal
                ' Blank or unparseable text reads back as Nothing.
                If Decimal.TryParse(Me.PercentMoisture, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' Inclusive 0 to 100. The check runs before rounding, so 100.04 throws even
                    ' though it would format as "100.0".
                    If (value.Value < 0D) OrElse (value.Value > 100D) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0084", String.Format("Percent Moisture {0} must be between [0.0-100.0] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException()
                    End If
                    Me.PercentMoisture = String.Format(CultureInfo.InvariantCulture, "{0:F1}", CDec(value))
                Else
                    Me.PercentMoisture = String.Empty
                End If
            End Set
        End Property

        ''' <summary>
        ''' Dry Molecular Weight (MW)
        ''' Must be between [-999.99-999.99] inclusive.
        ''' </summary>
        <XmlIgnore()> _
        Public Property DryMolecularWeight_ As Decimal?
            Get
                Dim val As Decimal
                If Decimal.TryParse(Me.DryMolecularWeight, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' Same ±999.99 inclusive range and two-decimal format as the pressure
                    ' wrappers.
                    If (value.Value < -999.99) OrElse (value.Value > +999.99) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0085", String.Format("Dry molecular weight {0} must be between [-999.99-999.99] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException()
                    End If
                    Me.DryMolecularWeight = String.Format(CultureInfo.InvariantCulture, "{0:F2}", CDec(value))
                Else
                    Me.DryMolecularWeight = String.Empty
                End If
            End Set
        End Property

        ''' <summary>
        ''' Wet Molecular Weight (MWw)
        ''' Must be between [-999.99-999.99] inclusive.
        ''' </summary>
        <XmlIgnore()> _
        Public Property WetMolecularWeight_ As Decimal?
            Get
                Dim val As Decimal
                If Decimal.TryParse(Me.WetMolecularWeight, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' Shares the range and two-decimal rule of DryMolecularWeight_, reported as
                    ' BXQA-0086.
                    If (value.Value < -999.99) OrElse (value.Value > +999.99) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0086", String.Format("Wet molecular weight {0} must be between [-999.99-999.99] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException()
                    End If
                    Me.WetMolecularWeight = String.Format(CultureInfo.InvariantCulture, "{0:F2}", CDec(value))
                Else
                    Me.WetMolecularWeight = String.Empty
                End If
            End Set
        End Property

        ''' <summary>
        ''' Average Velocity Without Wall Effects (va)
        ''' Must be between [-9999.99-9999.99] inclusive.
        ''' </summary>
        <XmlIgnore()> _
        Public Property AvgVelocityWithoutWallEffects_ As Decimal?
            Get
                Dim val As Decimal
                If Decimal.TryParse(Me.AvgVelocityWithoutWallEffects, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' The velocity range is ten times wider than the pressure range, ±9999.99
                    ' inclusive. Values are still stored with two decimals.
                    If (value.Value < -9999.99) OrElse (value.Value > +9999.99) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0087", String.Format("Average velocity without wall effects {0} must be between [-9999.99-9999.99] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException()
                    End If
                    Me.AvgVelocityWithoutWallEffects = String.Format(CultureInfo.InvariantCulture, "{0:F2}", CDec(value))
                Else
                    Me.AvgVelocityWithoutWallEffects = String.Empty
                End If
            End Set
        End Property

        ''' <summary>
        ''' Average Velocity With Wall Effects (vaw)
        ''' Must be between [-9999.99-9999.99] inclusive.
        ''' </summary>
        <XmlIgnore()> _
        Public Property AverageVelocityWithWallEffects_ As Decimal?
            Get
                Dim val As Decimal
                If Decimal.TryParse(Me.AverageVelocityWithWallEffects, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' Same range as AvgVelocityWithoutWallEffects_; out-of-range values raise
                    ' BXQA-0088 and throw.
                    If (value.Value < -9999.99) OrElse (value.Value > +9999.99) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0088", String.Format("Average velocity with wall effects {0} must be between [-9999.99-9999.99] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException()
                    End If
                    Me.AverageVelocityWithWallEffects = String.Format(CultureInfo.InvariantCulture, "{0:F2}", CDec(value))
                Else
                    Me.AverageVelocityWithWallEffects = String.Empty
                End If
            End Set
        End Property

        ''' <summary>
        ''' Calculated WAF
        ''' Must be between [-99.9999-99.9999] inclusive.
        ''' </summary>
        <XmlIgnore()> _
        Public Property CalculatedWAF_ As Decimal?
            Get
                Dim val As Decimal
                If Decimal.TryParse(Me.CalculatedWAF, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' Inclusive ±99.9999. Storage keeps four decimals, so 0.987654 becomes
                    ' "0.9877".
                    If (value.Value < -99.9999) OrElse (value.Value > +99.9999) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0089", String.Format("Calculated WAF {0} must be between [-99.9999-99.9999] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException()
                    End If
                    Me.CalculatedWAF = String.Format(CultureInfo.InvariantCulture, "{0:F4}", CDec(value))
                Else
                    Me.CalculatedWAF = String.Empty
                End If
            End Set
        End Property

        ''' <summary>
        ''' Average Stack Flow Rate  (Qa)
        ''' Must be between [0-9999999999] inclusive.
        ''' </summary>
        <XmlIgnore()> _
        Public Property AverageStackFlowRate_ As Decimal?
            Get
                Dim val As Decimal
                If Decimal.TryParse(Me.AverageStackFlowRate, NumberStyles.Number, CultureInfo.InvariantCulture, val) Then
                    Return val
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Decimal?)
                If value IsNot Nothing Then
                    ' Range 0 to 9999999999 inclusive, checked before rounding. 9999999999.4
                    ' passes and is stored as "9999999999".
                    If (value.Value < 0D) OrElse (value.Value > +9999999999D) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BXQA-0090", String.Format("Average stack flow rate {0} must be between [0-9999999999] inclusive.", value.Value))
                        Throw New ArgumentOutOfRangeException()
                    End If
                    ' F0 stores a whole number, so 1234567.8 becomes "1234568".
                    Me.AverageStackFlowRate = String.Format(CultureInfo.InvariantCulture, "{0:F0}", CDec(value))
                Else
                    Me.AverageStackFlowRate = String.Empty
                End If
            End Set
        End Property


#End Region

        ''' <summary>
        ''' IsNullable:=False: a Nothing string is omitted from the XML, while the empty string the
        ''' wrapper writes is serialized as an empty element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property NumberOfTraversePoints() As String
            Get
                Return Me.numberOfTraversePointsField
            End Get
            Set(value As String)
                Me.numberOfTraversePointsField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property BarometricPressure() As String
            Get
                Return Me.barometricPressureField
            End Get
            Set(value As String)
                Me.barometricPressureField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property StaticStackPressure() As String
            Get
                Return Me.staticStackPressureField
            End Get
            Set(value As String)
                Me.staticStackPressureField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property PercentCO2() As String
            Get
                Return Me.percentCO2Field
            End Get
            Set(value As String)
                Me.percentCO2Field = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property PercentO2() As String
            Get
                Return Me.percentO2Field
            End Get
            Set(value As String)
                Me.percentO2Field = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property PercentMoisture() As String
            Get
                Return Me.percentMoistureField
            End Get
            Set(value As String)
                Me.percentMoistureField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property DryMolecularWeight() As String
            Get
                Return Me.dryMolecularWeightField
            End Get
            Set(value As String)
                Me.dryMolecularWeightField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property WetMolecularWeight() As String
            Get
                Return Me.wetMolecularWeightField
            End Get
            Set(value As String)
                Me.wetMolecularWeightField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property AvgVelocityWithoutWallEffects() As String
            Get
                Return Me.avgVelocityWithoutWallEffectsField
            End Get
            Set(value As String)
                Me.avgVelocityWithoutWallEffectsField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property AverageVelocityWithWallEffects() As String
            Get
                Return Me.averageVelocityWithWallEffectsField
            End Get
            Set(value As String)
                Me.averageVelocityWithWallEffectsField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property CalculatedWAF() As String
            Get
                Return Me.calculatedWAFField
            End Get
            Set(value As String)
                Me.calculatedWAFField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
        Public Property AverageStackFlowRate() As String
            Get
                Return Me.averageStackFlowRateField
            End Get
            Set(value As String)
                Me.averageStackFlowRateField = value
            End Set
        End Property

        ''' <summary>
        ''' Naming the element on the list makes each item a repeated RATATraverseData element
        ''' directly under the run, with no wrapping list element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("RATATraverseData")> _
        Public Property RATATraverseData() As List(Of RATATraverseData)
            Get
                Return Me.rATATraverseDataField
            End Get
            Set(value As List(Of RATATraverseData))
                ' Accepts Nothing; AreEnumValuesOK_ then treats the run as having no traverse data
                ' and returns True.
                Me.rATATraverseDataField = value
            End Set
        End Property

    End Class

End Namespace
