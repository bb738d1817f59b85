' Holds a description plus integer fields for timing: the previous call time and an accumulator in
' milliseconds, a call count, and a one-minute interval between messages. StartTiming, StopTiming
' and CreateMsgAndResetAccumulators each take a flag that controls raising a message.
Option Compare Binary
Option Explicit On
Option Strict On
Public Class StatisticBuilder
   Private mstrDescription As String
   Private mlngPreviousCallMSec As Integer
   Private Const clngMsecDurationBetweenMsgs As Integer = 60000 '60,000 msec = 60 sec = 1 min
   Private mlngMSecAccumulator As Integer
   Private mlngCallCount As Integer

   Public Property Description As String
      Get
         Return mstrDescription
      End Get
      Set(value As String)
         mstrDescription = value
      End Set
   End Property

   ''' <summary>
   ''' raiseMsg defaults to False, so callers can leave it out.
   ''' </summary>
   Public Sub StartTiming(Optional raiseMsg As Boolean = False)
   End Sub

   Private Sub CreateMsgAndResetAccumulators(raiseMsg As Boolean)
   End Sub

   Public Sub StopTiming(Optional raiseMsg As Boolean = False)
   End Sub

End Class
