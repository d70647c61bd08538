''' <summary>
''' How a material is drawn: the file name of its texture below $$TEXTUREPATH$$.
''' </summary>
<Serializable()>
Public Class ECTMaterialAddonsDisplay
    Public Property texturename As String = ""

End Class
