Imports System.Runtime.CompilerServices

''' <summary>
''' Helpers shared by the building-part classes.
''' </summary>
Public Module Tools

    ''' <summary>
    ''' Appends pItem to the array, which is created with pItem as its one element when it is
    ''' Nothing.
    ''' </summary>
    Public Sub AddToCollection(Of T)(ByRef pCollection As T(), pItem As T)
        If pCollection Is Nothing Then
            ReDim pCollection(0)
        Else
            ReDim Preserve pCollection(pCollection.Length)
        End If
        pCollection(pCollection.Length - 1) = pItem
    End Sub

    ''' <summary>
    ''' True when the string is neither Nothing nor "".
    ''' </summary>
    <Extension()>
    Public Function ECIsNotEmpty(pString As String) As Boolean
        Return Not String.IsNullOrEmpty(pString)
    End Function

End Module
