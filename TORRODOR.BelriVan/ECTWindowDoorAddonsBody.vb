Imports System.Xml.Serialization
Imports System.Xml.Schema

''' <summary>
''' The body of a window or door: its size, frame, glass and bars, and the material polygons
''' that UpdateRectangleBody builds from them (in metres).
''' </summary>
<Serializable()>
Public Class ECTWindowDoorAddonsBody
    Public Property GlasMaterialUniqueID As String = ""
    Public Property FrameMaterialUniqueID As String = ""
    Public Property WindowbarMaterialUniqueID As String = ""
    ''' <summary>
    ''' Links restored by BelriVan.SetReferences from the IDs above; never written to XML.
    ''' </summary>
    <XmlIgnore()>
    Public Property GlasMaterial As ECTMaterial
    <XmlIgnore()>
    Public Property FrameMaterial As ECTMaterial
    <XmlIgnore()>
    Public Property WindowbarMaterial As ECTMaterial
    Public Property InputType As ENUMInputType
    Public Property IsReferenceWindow As Boolean
    Public Property RollDoorOrSectionalDoor As Boolean
    Public Property Width As Single
    Public Property Height As Single
    Public Property FrameWidth As Single
    Public Property FrameThickness As Single
    Public Property Glasratio As Single
    Public Property GlasThickness As Single
    Public Property Glasperimeter_FreeInput_Checked As Boolean
    Public Property VerticalWindowbarCount As Integer
    Public Property HorizontalWindowbarCount As Integer
    Public Property VerticalWindowbarWidth As Single
    Public Property HorizontalWindowbarWidth As Single
    Public Property WindowbarThickness As Single
    <XmlArrayItem("Item", Form:=XmlSchemaForm.Unqualified, IsNullable:=False), XmlArray(Form:=XmlSchemaForm.Unqualified)>
    Public Property Materials As ECTWindowDoorAddonsBodyMaterial()

    Public Sub AddMaterial(pMaterial As ECTWindowDoorAddonsBodyMaterial)
        Dim collection As ECTWindowDoorAddonsBodyMaterial() = Me.Materials
        Tools.AddToCollection(Of ECTWindowDoorAddonsBodyMaterial)(collection, pMaterial)
        Me.Materials = collection
    End Sub

End Class
