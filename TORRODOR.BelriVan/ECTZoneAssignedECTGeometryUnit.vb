''' <summary>
''' The ID of one geometry unit assigned to a zone.
''' </summary>
<Serializable()>
Public Class ECTZoneAssignedECTGeometryUnit
    Public Property ECTGeometryUnitUniqueId As String = ""

End Class
