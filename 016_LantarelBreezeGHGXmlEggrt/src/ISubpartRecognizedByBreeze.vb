''' <summary>
''' Friend, so only code in this assembly can implement or call this contract.
''' </summary>
Friend Interface ISubpartRecognizedByBreeze
    ''Model Interfacce
    ' This definition as a requirement that all subpart have.
    Function Calculate_() As Boolean
    Function GetGhgGasDetail_(ByVal theGasName As GHGasNameList) As GHGasInfoDetailsDataType

End Interface
