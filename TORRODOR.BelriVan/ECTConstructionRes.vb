''' <summary>
''' A construction result entry. No member of it is used by this library.
''' </summary>
<Serializable()>
Public Class ECTConstructionRes
End Class
