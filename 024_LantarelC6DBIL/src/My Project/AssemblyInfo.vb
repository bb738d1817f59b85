' Lantarel.C6.DBIL holds no class of its own: the C6 database layer is built once, in 020
' (Lantarel.C6.DBIL.F40), and this assembly hands it on to the callers of Lantarel.C6.DBIL.
<Assembly: System.Reflection.AssemblyTitle("Lantarel.C6.DBIL")>
