' STAND-IN for the data-acquisition host's version 5 COM servers (C5WrapperDN.*). They keep their
' data in the same plain files as the version 4 stand-ins in CWrapperDN, whose classes they are;
' the version 5 call forms (site IDs and connection strings) are part of those classes.

Public Class DIWrapper
    Inherits CWrapperDN.DIWrapper
End Class

Public Class StringServerWrapper
    Inherits CWrapperDN.StringServerWrapper
End Class

Public Class LookUpWrapper
    Inherits CWrapperDN.LTSMainWrapper
End Class

Public Class RG2OccRptDataWrapper
    Inherits CWrapperDN.RG2OccRptDataWrapper
End Class
