' Empty abstract base type; any behavior comes from derived classes.
Option Explicit On
Option Strict On
Option Infer Off
Namespace Lantarel.Common.General
    Public MustInherit Class DPANoncyclicBase
    End Class
End Namespace
