''' <summary>
''' The clock that intervals follow. This one reads the computer clock; an estimate of another
''' machine's clock derives from it.
''' </summary>
Public Class ClockEstimator

    Public Overridable ReadOnly Property Now As Date
        Get
            Return Date.Now
        End Get
    End Property

End Class
