Imports System.Xml.Serialization
Imports System.Xml.Schema

''' <summary>
''' One building geometry: its units (rooms, outside, neighbours) and the areas between them.
''' </summary>
<Serializable()>
Public Class ECTGeometry
    ''' <summary>
    ''' Name and UniqueID start as "", so a new geometry serializes without Nothing in them.
    ''' </summary>
    Public Property Name As String = ""
    Public Property UniqueID As String = ""
    ''' <summary>
    ''' Each array is written as a wrapper element holding unqualified "Item" elements; the arrays
    ''' start as Nothing, and a Nothing array writes no element.
    ''' </summary>
    <XmlArrayItem("Item", Form:=XmlSchemaForm.Unqualified, IsNullable:=False), XmlArray(Form:=XmlSchemaForm.Unqualified)>
    Public Property GenericParameters As ECTGeometryGenericParameter()
    <XmlArrayItem("Item", Form:=XmlSchemaForm.Unqualified, IsNullable:=False), XmlArray(Form:=XmlSchemaForm.Unqualified)>
    Public Property ECTGeometryUnits As ECTGeometryUnit()
    <XmlArrayItem("Item", Form:=XmlSchemaForm.Unqualified, IsNullable:=False), XmlArray(Form:=XmlSchemaForm.Unqualified)>
    Public Property ECTGeometryAreas As ECTGeometryArea()
    ''' <summary>
    ''' BuildingYear stays 0 when its element is missing from the XML.
    ''' </summary>
    Public Property BuildingYear As Integer

End Class
