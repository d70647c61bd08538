''' <summary>
''' The eco data of a material.
''' </summary>
<Serializable()>
Public Class ECTMaterialAddonsOekoBaustoffe
    Public Property OekoBsName As String = ""
    Public Property OekoBsDensity As Single
    Public Property OekoBsDateCreated As Date
    Public Property OekoBsDateChanged As Date
    Public Property OekoBsManufactorersID As String = ""

End Class
