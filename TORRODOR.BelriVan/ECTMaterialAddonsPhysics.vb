''' <summary>
''' The physics values of a material. No member of it is used by this library.
''' </summary>
<Serializable()>
Public Class ECTMaterialAddonsPhysics
End Class
