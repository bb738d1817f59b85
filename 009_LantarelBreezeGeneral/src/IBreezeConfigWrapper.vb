' Contract exposing a site identifier, a facility list, and lookup of one facility by integer.
Imports System.Collections.Generic

Public Interface IBreezeConfigWrapper
    ReadOnly Property CedarSiteId As String
    ReadOnly Property Facilities As List(Of BreezeConfigFacility)
    Function FindFacility(oris As Integer) As BreezeConfigFacility
End Interface
