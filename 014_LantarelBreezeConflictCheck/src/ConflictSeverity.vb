''' <summary>
''' Values rise with severity, so OnlineWarning ranks above OfflineWarning.
''' </summary>
Public Enum ConflictSeverity
  None = 0
  Info
  OfflineWarning
  OnlineWarning
  Serious      ' Typically invalid until fix
End Enum
