''' <summary>
''' Members have no explicit values and number from None = 0 in listed order, so inserting or
''' reordering changes every later number. UIMCPCDef and UITagDef carry no access note.
''' </summary>
Public Enum TableNameEnum As Integer

    None
    ConfigData                      ' table (R/W)
    UserConfigData                  ' table (R/W)
    Alarms                          ' table (R/W)
    Constants                       ' table (R/W)
    ConstantsAudit                  ' table (R/W)
    DataPoints                      ' table (R/W)
    DataPointsAudit                 ' table (R/W)
    QADaily                         ' table (R/W)
    QADailyAudit                    ' table (R/W)
    QATests                         ' table (R/W)
    QATestsAudit                    ' table (R/W)
    DataPointsST                   ' shortterm DB (R/O)
    DataPointsSTAudit              ' shortterm DB (R/W)
    IOAuditDataST                   ' shortterm DB (R/O)
    CurrentData                     ' shared memory (R/O)
    CurrentIO                       ' shared memory (R/W)
    CurrentUI                       ' shared memory (R/W)
    HistoryData                     ' shared memory (R/O)
    Messages                        ' shared memory (R/W)
    UIMCPCDef
    UITagDef
    AuditTrailByTime = Messages

End Enum
