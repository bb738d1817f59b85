' Holds a test entry point whose calls are compiled only into DEBUG builds and which does nothing.
Imports Events = Lantarel.C6.IOS.Engine.Events
Imports DiagnosticsExtensions = Lantarel.C6.IOS.Engine.DiagnosticsExtensions

Imports System.Net.Sockets
Imports SysThrd = System.Threading

Imports System.Drawing.Design
Imports ISS = Lantarel.C6.IOS.DataObjects

Public Module UnitTests

    <System.Diagnostics.Conditional("DEBUG")>
    Public Sub RunUnitTests()

    End Sub

End Module
