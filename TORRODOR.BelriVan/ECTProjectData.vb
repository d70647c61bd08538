''' <summary>
''' The project header of a document.
''' </summary>
<Serializable()>
Public Class ECTProjectData
    Public Property Name As String = ""
    Public Property Postcode As String = ""
    Public Property Town As String = ""
    Public Property DateCreated As Date
    Public Property theta_e As Single
    Public Property theta_m_e As Single

End Class
