Imports System.Xml.Serialization
Imports System.Xml.Schema

''' <summary>
''' A zone: the geometry units assigned to it, by their IDs.
''' </summary>
<Serializable()>
Public Class ECTZone
    <XmlArrayItem("Item", Form:=XmlSchemaForm.Unqualified, IsNullable:=False), XmlArray(Form:=XmlSchemaForm.Unqualified)>
    Public Property AssignedECTGeometryUnits As ECTZoneAssignedECTGeometryUnit()

End Class
