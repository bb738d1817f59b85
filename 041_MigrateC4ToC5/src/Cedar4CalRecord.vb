''' <summary>
''' One row of the legacy Calibration table, as LegacyCalData reads it. Fields stay at their
''' defaults when the column is null or absent.
''' </summary>
Public Class Cedar4CalRecord

#Region " Class Data "

  Public ReadOnly RecordID As Integer

#End Region

#Region " Class Methods "

  Public Sub New(ByVal recordID As Integer)
    Me.RecordID = recordID
  End Sub

  Public AffectedPID As Integer
  Public CalPID As Integer
  Public TStamp As Date
  Public DahsTStamp As Date
  Public Regs As CalRegs
  Public AnalyzerScale As CalAnalyzerScale
  Public GasLevel As CalGasLevel
  Public ReferenceValue As Single?
  Public MeasuredValue As Single?
  Public AllowableDrift As Single?
  Public AbsoluteDrift As Boolean
  Public InstrumentSpan As Single?
  Public FailAbove As Boolean
  Public FailBelow As Boolean
  Public FailOOC As Boolean
  Public FailOOC5Day As Boolean
  Public Manual As Boolean
  Public OnlineStatus As CalOnlineStatus = CalOnlineStatus.Unknown
  Public CID As String
  Public MID As String
  Public InjEndTStamp As Date?
  Public CylID As String
  Public CylExpDate As Date?
  Public CylVendorID As String
  Public CylGasCode As String
  Public FailExpiredCylinder As Boolean

#End Region

End Class
