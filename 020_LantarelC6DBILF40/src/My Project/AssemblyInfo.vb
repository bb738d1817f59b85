' The tests reach the layer's Friend helpers (reader and command extensions, xValue parsing).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("LantarelC6DBIL.Tests")>
