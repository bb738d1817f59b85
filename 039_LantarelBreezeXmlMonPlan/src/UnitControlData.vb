' Holds one emission control record for a unit, read from XML: parameter and control codes,
' indicator flags, and install, optimization and retire dates. The dates are kept as text so they
' can be absent. The functions ending in an underscore parse that text into Date values. A missing
' install or optimization date becomes Date.MinValue, and a missing retire date becomes
' Date.MaxValue, so a control with no retire date reads as in service with no end.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports Lantarel.Common.General

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType(AnonymousType:=True), _
 XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class UnitControlData
#Region "Shared/Static members"
#End Region 'Shared/Static members

#Region "Private data"
    Private parameterCodeField As UnitControlParameterCodeType
    Private controlCodeField As ControlCodeType
    Private originalCodeField As IndicatorType
    Private installDateField As String
    Private optimizationDateField As String
    Private seasonalControlsIndicatorField As IndicatorType
    Private retireDateField As String
#End Region 'Private data

#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region 'Constructors

#Region "Methods"

#End Region 'Methods

#Region "Properties"

#End Region 'Properties

#Region "Xml properties"
#Disable Warning BC42105
#Disable Warning BC42106
    ''' <summary>
    ''' Returning Nothing from a function typed As Date gives the default Date, which is
    ''' Date.MinValue. A missing or unparseable install date therefore compares as earlier than any
    ''' real date.
    ''' </summary>
    Public Function InstallDate_() As Date
        Dim instDate As Date
        If Date.TryParse(InstallDate, instDate) Then
            Return instDate
        Else
            Return Nothing 'If instDate is Date.MinValue, set to Nothing.
        End If
    End Function
    ''' <summary>
    ''' Follows the same rule as InstallDate_: a failed parse gives Date.MinValue rather than an
    ''' exception.
    ''' </summary>
    Public Function OptimizationDate_() As Date
        Dim optDt As Date
        If Date.TryParse(OptimizationDate, optDt) Then
            Return optDt
        Else
            Return Nothing 'If optDt is Date.MinValue, set to Nothing.
        End If
    End Function
    ''' <summary>
    ''' With no parseable retire date, Date.MaxValue keeps any range check that uses this as an
    ''' upper bound open-ended.
    ''' </summary>
    Public Function RetireDate_() As Date
        Dim retDt As Date
        If Date.TryParse(RetireDate, retDt) Then
            Return retDt
        Else
            Return Date.MaxValue
        End If
    End Function
    Public Property ParameterCode() As UnitControlParameterCodeType
        Get
            Return parameterCodeField
        End Get
        Set(ByVal value As UnitControlParameterCodeType)
            parameterCodeField = value
        End Set
    End Property
    Public Property ControlCode() As ControlCodeType
        Get
            Return controlCodeField
        End Get
        Set(ByVal value As ControlCodeType)
            controlCodeField = value
        End Set
    End Property
    Public Property OriginalCode() As IndicatorType
        Get
            Return originalCodeField
        End Get
        Set(ByVal value As IndicatorType)
            originalCodeField = value
        End Set
    End Property
    ''' <summary>
    ''' Typed as String rather than Date, so an absent element can stay Nothing instead of forcing a
    ''' date value. The same applies to OptimizationDate and RetireDate below.
    ''' </summary>
    <XmlElement(IsNullable:=False)> _
    Public Property InstallDate() As String
        Get
            Return installDateField
        End Get
        Set(ByVal value As String)
            installDateField = value
        End Set
    End Property
    <XmlElement(IsNullable:=False)> _
    Public Property OptimizationDate() As String
        Get
            Return optimizationDateField
        End Get
        Set(ByVal value As String)
            optimizationDateField = value
        End Set
    End Property
    Public Property SeasonalControlsIndicator() As IndicatorType
        Get
            Return seasonalControlsIndicatorField
        End Get
        Set(ByVal value As IndicatorType)
            seasonalControlsIndicatorField = value
        End Set
    End Property
    <XmlElement(IsNullable:=False)> _
    Public Property RetireDate() As String
        Get
            Return retireDateField
        End Get
        Set(ByVal value As String)
            retireDateField = value
        End Set
    End Property
#Enable Warning BC42105
#Enable Warning BC42106
#End Region 'Xml properties
End Class 'UnitControlData
