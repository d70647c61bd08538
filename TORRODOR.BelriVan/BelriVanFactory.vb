' Loads a document from disk, or rebuilds a document, material, construction or window/door from
' serialized text, through COM-visible factory methods. File loading reads the whole file as text
' and passes it to BelriVan_Deserialize. That method runs the version conversion on the text
' before deserializing. The three part-level wrappers handle failure differently from the
' document-level one. They show a message box and return a fresh default object, while the
' document-level call throws.
Imports System.IO


<ComClass(BelriVanFactory.ClassId, BelriVanFactory.InterfaceId, BelriVanFactory.EventsId)> _
Public Class BelriVanFactory

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "58F1583A-3141-47EA-AE79-E6714773587F"
    Public Const InterfaceId As String = "83A03D00-A057-4443-A104-23DA3525FC53"
    Public Const EventsId As String = "3E492A9E-2E75-4C8F-93D5-8744D6E70378"
#End Region


    ''' <summary>
    ''' Any file error, such as a missing file or denied access, propagates to the caller, because
    ''' the Try has no Catch. Empty file text yields Nothing.
    ''' </summary>
    Public Function LoadBelriVanFromFile(ByVal fileName As String) As BelriVan

        Dim pFile As FileStream = Nothing
        Dim pBelriVan As BelriVan
        Dim pXmlStringReader As StreamReader = Nothing
        Try
            pFile = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            pXmlStringReader = New StreamReader(pFile)
            Dim pXmlString As String = pXmlStringReader.ReadToEnd()

            ' The reader and stream are closed as soon as the text is in memory, before
            ' deserializing. The Finally block then disposes them again, which is harmless after
            ' Close and also covers an early exception.
            pXmlStringReader.Close()
            pFile.Close()

            pBelriVan = BelriVan_Deserialize(pXmlString)

        Finally
            If Not pFile Is Nothing Then
                pFile.Dispose()
            End If
            If Not pXmlStringReader Is Nothing Then
                pXmlStringReader.Dispose()
            End If
        End Try

        Return pBelriVan

    End Function

    ''' <summary>
    ''' On failure, the reason comes back through ex. The user sees it in a box, and a new default
    ''' ECTMaterial is returned in place of Nothing. The two wrappers below follow the same pattern.
    ''' </summary>
    Public Function ECTMaterial_Deserialize(ByVal pString As String) As ECTMaterial
        Dim pECTMaterial As ECTMaterial = Nothing
        Dim ex As New Exception
        If ECTMaterial.Deserialize(pString, pECTMaterial, ex) Then
            Return pECTMaterial
        Else
            MsgBox("ECTMaterial_Deserialize:" & ex.Message)
        End If
        Return New ECTMaterial
    End Function

    Public Function ECTWindowDoor_Deserialize(ByVal pString As String) As ECTWindowDoor
        Dim pECTConstruction As ECTWindowDoor = Nothing
        Dim ex As New Exception
        If ECTWindowDoor.Deserialize(pString, pECTConstruction, ex) Then
            Return pECTConstruction
        Else
            MsgBox("ECTWindowDoor_Deserialize:" & ex.Message)
        End If
        Return New ECTWindowDoor
    End Function

    Public Function ECTConstruction_Deserialize(ByVal pString As String) As ECTConstruction
        Dim pECTConstruction As ECTConstruction = Nothing
        Dim ex As New Exception
        If ECTConstruction.Deserialize(pString, pECTConstruction, ex) Then
            Return pECTConstruction
        Else
            MsgBox("ECTConstruction_Deserialize:" & ex.Message)
        End If
        Return New ECTConstruction
    End Function

    Public Function BelriVan_Deserialize(ByVal pString As String) As BelriVan

        Dim pBelriVan As BelriVan = Nothing
        Dim ex As New Exception

        ' Text that fails the ECIsNotEmpty check returns Nothing without conversion. Text that
        ' passes but fails deserialization throws with the reason prefixed.
        If pString.ECIsNotEmpty Then
            Convert._Convert_Document_To_Current_Version(pString)
            If BelriVan.Deserialize(pString, pBelriVan, ex) Then
                Return pBelriVan
            Else
                Throw New Exception("BelriVan_Deserialize:" & ex.Message)
            End If
        Else
            Return Nothing
        End If

    End Function
End Class
