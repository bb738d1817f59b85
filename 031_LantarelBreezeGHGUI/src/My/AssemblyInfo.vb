' The name the program shows in its message boxes and labels (My.Application.Info.ProductName).
<Assembly: System.Reflection.AssemblyProduct("Breeze GHG")>
<Assembly: System.Reflection.AssemblyTitle("Breeze GHG")>
