Option Strict On
Option Explicit On
Option Infer Off

''' <summary>This class encapsulates hardware scaling</summary>
''' <remarks>This class does not implement INotifyPropertyChanged because it does not raise any events</remarks>
Public Class IOSChannelScaling

#Region " Public Fields "
    Public HWMin As Decimal
    Public HWMax As Decimal
    Public DASMin As Decimal
    Public DASMax As Decimal
#End Region

#Region " Public Properties "
    ''' <summary>
    ''' Only the hardware range is checked here. A zero hardware span would divide by zero in
    ''' GetScaledDASValue.
    ''' </summary>
    Public ReadOnly Property CanScale() As Boolean
        Get
            Return (Me.HWMin <> Me.HWMax)
        End Get
    End Property
#End Region

#Region " GetScaledDASValue, GetScaledHWValue "

    Public Function GetScaledDASValue(ByVal hwValue As System.Nullable(Of Decimal)) As System.Nullable(Of Decimal)
        If Not hwValue.HasValue Then Return hwValue ' Cannot scale a null
        If Not Me.CanScale Then Return hwValue ' No channel scaling is required for this channel

        ' This is a linear map. With HW 4..20 and DAS 0..100, a hardware value of 12 gives (8
        ' / 16) * 100 + 0 = 50.
        Return (((hwValue - Me.HWMin) / (Me.HWMax - Me.HWMin)) * (Me.DASMax - Me.DASMin)) + Me.DASMin
    End Function

    Public Function GetScaledHWValue(ByVal dasValue As System.Nullable(Of Decimal)) As System.Nullable(Of Decimal)
        If Not dasValue.HasValue Then Return dasValue ' Cannot scale a null
        If Not Me.CanScale Then Return dasValue ' No channel scaling is required for this channel

        ' This divides by the DAS span, which CanScale does not check, so DASMin must differ
        ' from DASMax.
        Return (((dasValue - Me.DASMin) / (Me.DASMax - Me.DASMin)) * (Me.HWMax - Me.HWMin)) + Me.HWMin
    End Function
#End Region

End Class
