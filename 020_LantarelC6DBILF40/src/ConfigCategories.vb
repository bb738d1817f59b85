''' <summary>Config classes of the ConfigDB, named as the records' ConfigClass.</summary>
Public Enum ConfigCategories
    C5LOOKUP
End Enum
