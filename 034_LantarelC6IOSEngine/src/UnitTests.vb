' Runs the string-helper assertions; calls to RunUnitTests are dropped unless the calling build
' defines DEBUG.
Option Explicit On
Option Strict On

Public Module UnitTests

  <System.Diagnostics.Conditional("DEBUG")> _
  Public Sub RunUnitTests()
    ZZStringMethods.RunUnitTests()
  End Sub

End Module
