''' <summary>
''' Calibration gas levels are numbered 0 to 2, with Zero as 0.
''' </summary>
Public Enum CalGasLevel
    Zero = 0
    Mid = 1
    High = 2

End Enum
