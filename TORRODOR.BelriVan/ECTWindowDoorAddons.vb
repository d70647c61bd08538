''' <summary>
''' The parts of a window or door. The callers create Body, Physics and Acustic.
''' </summary>
<Serializable()>
Public Class ECTWindowDoorAddons
    Public Property Body As ECTWindowDoorAddonsBody
    Public Property Physics As ECTWindowDoorAddonsPhysics
    Public Property Acustic As ECTWindowDoorAddonsAcustic
    Public Property WindowDoorRenovationType As ENUMWindowDoorRenovationType

End Class
