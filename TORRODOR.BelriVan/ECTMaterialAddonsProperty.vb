''' <summary>
''' One keyed property value of a material, with the unit it is given in.
''' </summary>
<Serializable()>
Public Class ECTMaterialAddonsProperty
    Public Property PropertyId As String = ""
    Public Property Value As Single
    Public Property ValueBaseUnit As ENUMMaterialBaseUnit

End Class
