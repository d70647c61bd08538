''' <summary>
''' ArrayList whose default indexer forwards directly to the base Item, unchanged behaviour.
''' </summary>
Public Class MyCollection
    Inherits System.Collections.ArrayList

    Default Public Property MyItem(ByVal pIdx As Integer) As Object
        Get
            Return MyBase.Item(pIdx)
        End Get
        Set(value As Object)
            MyBase.Item(pIdx) = value
        End Set
    End Property


End Class
