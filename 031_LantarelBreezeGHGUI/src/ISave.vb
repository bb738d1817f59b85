''' <summary>
''' A workspace editor that writes its controls back into the report. MainForm calls Save on the
''' open editor before every task panel action.
''' </summary>
Public Interface ISave
    Function Save() As Boolean
End Interface
