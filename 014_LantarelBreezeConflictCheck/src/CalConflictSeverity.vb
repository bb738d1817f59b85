''' <summary>
''' Values rise with severity, and None is zero, which is the default value.
''' </summary>
Public Enum CalConflictSeverity
  None = 0
  Info
  Warning
  Serious      ' Typically invalid until fix
End Enum
